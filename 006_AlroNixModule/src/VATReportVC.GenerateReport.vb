' Builds the result tables of one VAT return from posted business documents inside a single
' UnitOfWork that shares the view's data layer. The handler works in fixed phases, and each phase
' ends in CommitChanges, because later phases read through XPQuery and XPCollection criteria and
' so see only what earlier phases wrote to the database. Database-specific SQL, chosen by
' GLOBAL_SQLType, fills in missing VAT dates first and clears the tariff lists later. Progress is
' reported through InitWork, DoWork and FinalWork events, with one InitWork per phase sized to its
' row count. The view is refreshed last, because its ObjectSpace knows nothing of this
' UnitOfWork's work.
Imports DevExpress.Data
Imports System.Collections
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Editors
Partial Public Class VATReportVC
    Inherits ViewController

    ''' <summary>
    ''' Rebuilds every result table of the selected VATReport. Details come from invoices,
    ''' registries, ledger, cash and general documents, and every later step reads the committed
    ''' details: rate groups, unpaid payables, tariff lists and limit lists.
    ''' </summary>
    Private Sub aGenerateVATReport_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aGenerateVATReport.Execute
        ' TryCast gives Nothing when the view's ObjectSpace is not an XPObjectSpace. The method
        ' takes the data layer from it here and passes it on to CheckVATAvowalType further down.
        Dim myObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' All work runs in its own UnitOfWork on the view's data layer and is committed step by
        ' step. The view's ObjectSpace does not see the changes until the refresh at the end.
        Dim Session As New DevExpress.Xpo.UnitOfWork(myObjectSpace.Session.DataLayer)
        ' Only the first selected report is processed. It is reloaded by Oid into the new
        ' UnitOfWork so it can be changed and committed there.
        Dim vatrep As VATReport = Session.GetObjectByKey(Of VATReport)(TryCast(Me.View.SelectedObjects(0), VATReport).Oid)
        ' A report that was deleted after it was selected is not found by key, and the action
        ' stops before any result row is deleted.
        If vatrep Is Nothing Then Exit Sub

        ' Opens a one-step progress phase that covers the deletions and the date backfill. No
        ' DoWork is raised for it.
        RaiseEvent InitWork(1, 1, 1)
        ' Every earlier result of this report is deleted first, so a rerun replaces the totals
        ' instead of adding to them. VATReport07 and VATReport08 are cleared later, by SQL.
        Dim VATDeleted As XPCollection(Of VATReportDetail) = New XPCollection(Of VATReportDetail)(Session, CriteriaOperator.Parse("VATReport=?", vatrep))
        ' Deletion is only marked in the UnitOfWork here. The rows are removed in the database at
        ' CommitChanges, together with the three sets deleted below.
        Session.Delete(VATDeleted)

        ' Unpaid-payables rows of this report, which are rebuilt later from the payables matching.
        Dim VATNoPaysDeleted As XPCollection(Of VATReportNoPayDetail) = New XPCollection(Of VATReportNoPayDetail)(Session, CriteriaOperator.Parse("VATReport=?", vatrep))
        Session.Delete(VATNoPaysDeleted)

        ' Rate and partner group rows, which are rebuilt from the detail rows after those are
        ' committed.
        Dim VATgroupDeleted As XPCollection(Of VATReportGroup) = New XPCollection(Of VATReportGroup)(Session, CriteriaOperator.Parse("VATReport=?", vatrep))
        Session.Delete(VATgroupDeleted)

        ' Limit-list rows of both kinds, per document and per partner, which are rebuilt at the
        ' end of the handler.
        Dim VATgroup2MDeleted As XPCollection(Of VATReportGroupCustomers2M) = New XPCollection(Of VATReportGroupCustomers2M)(Session, CriteriaOperator.Parse("VATReport=?", vatrep))
        Session.Delete(VATgroup2MDeleted)


        ' Only the three dialects handled below get an update statement.
        Dim CommandStr As String = ""
        ' Every dialect does the same thing: InvoiceVATRows rows without a DateVAT take the
        ' DateExecution of their invoice header, and headers whose GCRecord is set are skipped.
        ' The invoice query below filters on GetDate(DateVAT), so a row left with a null DateVAT
        ' would never be reported.
        Select Case GLOBAL_SQLType
            Case eSQLType.MySQL
                ' MySQL form: the join is written in the UPDATE clause, and SET follows it.
                CommandStr = " UPDATE InvoiceVATRows t1 JOIN Invoiceheader t2 ON"
                CommandStr += " t1.InvoiceHeader = t2.Oid"
                CommandStr += " SET t1.DateVAT = t2.DateExecution"
                CommandStr += " WHERE t1.DateVAT IS NULL AND t2.GCRecord IS NULL"
            Case eSQLType.MSSQL
                ' SQL Server form: the updated table is joined in a FROM clause under the alias
                ' t1, and SET names the column of that table.
                CommandStr = " UPDATE InvoiceVATRows SET DateVAT=t2.DateExecution"
                CommandStr += " from InvoiceVATRows t1 JOIN Invoiceheader t2 ON"
                CommandStr += " t1.InvoiceHeader = t2.Oid"
                CommandStr += " WHERE t1.DateVAT Is NULL And t2.GCRecord Is NULL"
            Case eSQLType.PostgreSQL
                ' PostgreSQL form: identifiers are double-quoted to keep their mixed case. The
                ' join condition moves into WHERE, because UPDATE ... FROM takes no ON clause.
                CommandStr = "UPDATE ""InvoiceVATRows"" t1 set ""DateVAT""=t2.""DateExecution"""
                CommandStr += " from ""InvoiceHeader"" t2"
                CommandStr += " WHERE t1.""InvoiceHeader""=t2.""Oid"""
                CommandStr += " AND t1.""DateVAT"" IS NULL AND t2.""GCRecord"" IS NULL"
        End Select
        ' ExecuteNonQuery writes to the database directly, not through objects of this Session.
        ' InvoiceVATRows objects loaded into the Session afterwards therefore see the new dates.
        Session.ExecuteNonQuery(CommandStr)
        ' Writes the deletions marked above, so the result rows created from here on replace the
        ' old ones instead of joining them.
        Session.CommitChanges()

        ' Runs after the backfill and before the invoice query. It receives the view's object
        ' space and the report's date range, not this UnitOfWork.
        CheckVATAvowalType(myObjectSpace, vatrep.DateFrom, vatrep.DateTo)

        ' Dates compare on the date part, both ends inclusive. Only final, non-proforma invoices
        ' of the report's company with InvoiceTypeBase 0 to 3 are taken.
        Dim InvoiceVATRowsCollection As XPCollection(Of InvoiceVATRows) =
            New XPCollection(Of InvoiceVATRows)(Session, CriteriaOperator.Parse("GetDate(DateVAT)>=? and " &
                                                                "GetDate(DateVAT)<=? and " &
                                                                "InvoiceHeader.CustomersFrom=? and " &
                                                                "InvoiceHeader.IsEditable=False and " &
                                                                "InvoiceHeader.IsProforma=False and " &
                                                                "InvoiceHeader.InvoiceType.InvoiceTypeBase In (0,1,2,3)",
                                                                vatrep.DateFrom.Date, vatrep.DateTo.Date, vatrep.CustomersFrom))

        ' InitWork gives the number of DoWork calls that follow in this phase.
        RaiseEvent InitWork(1, 1, InvoiceVATRowsCollection.Count)
        ' Each InvoiceVATRows row holds one rate of one invoice. On accrual basis it yields a
        ' single detail row; on cash basis it yields one row per settlement.
        For Each invvatrows As InvoiceVATRows In InvoiceVATRowsCollection
            RaiseEvent DoWork()
            ' Cash-basis invoices are reported by payment, not as a whole. Each payment-type
            ' PCIDetail for the same document gets its own row, holding the share |BallanceHUF| /
            ' |sumBalHUF| of the invoice VAT and base. The payment date becomes the row's DateVAT.
            ' Example: VAT 27,000, sumBalHUF 100,000, payment 40,000 gives 10,800. The query has
            ' no lower date bound, so every payment up to the end of DateTo gets a row.
            If invvatrows.InvoiceHeader.VATAvowalType = eVATAvowalType.eFinancial Then
                ' Settlements are found by the invoice header's ConnectInfo, partner and company
                ' on the receivables side. An invoice with several VAT rows runs this query once
                ' per row, so each rate gets its own share of every payment.
                Dim myPCICollection As XPCollection(Of PCIDetail) = New XPCollection(Of PCIDetail)(Session, CriteriaOperator.Parse("GetDate(DateExecution)<=? and " &
                                                                                                 " PartnerType=? and " &
                                                                                                 " ConnectInfo=? and " &
                                                                                                 " Customers=? and " &
                                                                                                 " CustomersFrom=?",
                                                                                                vatrep.DateTo.Date, ePartnerType.eReceivables, invvatrows.InvoiceHeader.ConnectInfo, invvatrows.InvoiceHeader.Customers, invvatrows.InvoiceHeader.CustomersFrom))
                Dim mypc As PCIDetail
                ' Reset for each invoice VAT row, so a divisor never carries over from the
                ' previous document.
                Dim sumBalHUF As Double = 0
                ' Only the first row's PCIGroup.AmountHUF_Account is used as the divisor. With no
                ' PCIDetail rows it stays 0, but then the next loop adds nothing either.
                For Each mypc In myPCICollection
                    sumBalHUF = mypc.PCIGroup.AmountHUF_Account
                    Exit For
                Next
                ' Second pass over the same collection. The first pass only read the divisor.
                For Each mypc In myPCICollection
                    ' Only these MainType values count as settlements. The "01-Account" entry,
                    ' which is the document itself, never produces a row.
                    If mypc.MainType = "02-Bank" Or mypc.MainType = "03-Cassa" Or
                            mypc.MainType = "04-Compensation" Or mypc.MainType = "05-Ratediff" Then
                        ' A new object created in this UnitOfWork is written at the next
                        ' CommitChanges without an explicit Save.
                        Dim VATD As New VATReportDetail(Session)
                        VATD.VATReportDetailRowType = eVATReportDetailRowType.efromInvoice
                        VATD.VATReport = vatrep
                        ' Each share is rounded separately, half away from zero, to whole units
                        ' (10,800.5 becomes 10,801). The shares of one invoice can therefore
                        ' differ from its total by a unit or two.
                        VATD.AmountVATOut = Math.Round(invvatrows.AmountVATHUF * (Math.Abs(mypc.BallanceHUF) / Math.Abs(sumBalHUF)), 0, MidpointRounding.AwayFromZero)
                        VATD.AmountVATOutBase = Math.Round(invvatrows.AmountNettoHUF * (Math.Abs(mypc.BallanceHUF) / Math.Abs(sumBalHUF)), 0, MidpointRounding.AwayFromZero)
                        ' Invoices are output documents, so both input amounts stay zero.
                        VATD.AmountVATIn = 0
                        VATD.AmountVATInBase = 0
                        VATD.VAT = invvatrows.VAT
                        VATD.DocumentNumber = invvatrows.InvoiceHeader.DocumentNumber
                        VATD.Customers = invvatrows.InvoiceHeader.Customers
                        ' DateExecution keeps the invoice date while DateVAT takes the payment
                        ' date, so the row shows both dates.
                        VATD.DateExecution = invvatrows.InvoiceHeader.DateExecution
                        VATD.PartnerType = ePartnerType.eReceivables
                        VATD.DateVAT = mypc.DateExecution
                        VATD.PayMode = invvatrows.InvoiceHeader.PaymentOption.PayMode
                        VATD.Note = invvatrows.InvoiceHeader.Description
                    End If
                Next
            Else
                ' Accrual-basis invoice rows are taken whole, with the header's DateExecution as
                ' DateVAT.
                Dim VATD As New VATReportDetail(Session)
                ' Accrual branch: one detail row with the full VAT and net amounts of this rate.
                VATD.VATReportDetailRowType = eVATReportDetailRowType.efromInvoice
                VATD.VATReport = vatrep
                VATD.AmountVATOut = invvatrows.AmountVATHUF
                VATD.AmountVATOutBase = invvatrows.AmountNettoHUF
                VATD.AmountVATIn = 0
                VATD.AmountVATInBase = 0
                VATD.VAT = invvatrows.VAT
                VATD.DocumentNumber = invvatrows.InvoiceHeader.DocumentNumber
                VATD.Customers = invvatrows.InvoiceHeader.Customers
                VATD.DateExecution = invvatrows.InvoiceHeader.DateExecution
                VATD.PartnerType = ePartnerType.eReceivables
                ' The header's DateExecution is used here, not the row's own DateVAT that the
                ' query filtered on. The two are equal for rows that were filled by the backfill.
                VATD.DateVAT = invvatrows.InvoiceHeader.DateExecution
                VATD.PayMode = invvatrows.InvoiceHeader.PaymentOption.PayMode
                VATD.Note = invvatrows.InvoiceHeader.Description
            End If
        Next

        ' The upper bound is DateTo at 23:59, 1,439 minutes after midnight, so rows timed during
        ' the last day are included. The lower bound uses DateFrom as stored, including any time
        ' part.
        Dim RegistryRowsFinancialCollection As XPCollection(Of RegistryRowsFinancial) =
            New XPCollection(Of RegistryRowsFinancial)(Session, CriteriaOperator.Parse("DateVAT>=? and " &
                                                                "DateVAT<=? and " &
                                                                "RegistryHeader.CustomersFrom=? and " &
                                                                "RegistryHeader.IsEditable=False and " &
                                                                "RegistryHeader.IsStorno=False",
                                                                vatrep.DateFrom, DateAdd(DateInterval.Minute, 24 * 60 - 1, vatrep.DateTo.Date), vatrep.CustomersFrom))
        ' Next phase: financial registry rows on the input (payables) side. Their VAT is derived
        ' here from BruttoAmount and the rate.
        RaiseEvent InitWork(1, 1, RegistryRowsFinancialCollection.Count)
        For Each RR As RegistryRowsFinancial In RegistryRowsFinancialCollection
            RaiseEvent DoWork()
            ' The registry header's own avowal type chooses between cash and accrual handling.
            If RR.RegistryHeader.F_VATAvowalType = eVATAvowalType.eFinancial Then
                ' Same settlement lookup as for invoices, but on the payables side and keyed by
                ' the registry header's F_ConnectInfo, partner and company.
                Dim myPCICollection As XPCollection(Of PCIDetail) = New XPCollection(Of PCIDetail)(Session, CriteriaOperator.Parse("GetDate(DateExecution)<=? and " &
                                                                                                " PartnerType=? and " &
                                                                                                " ConnectInfo=? and " &
                                                                                                " Customers=? and " &
                                                                                                " CustomersFrom=?",
                                                                                                vatrep.DateTo.Date, ePartnerType.ePayabels, RR.RegistryHeader.F_ConnectInfo, RR.RegistryHeader.Customers, RR.RegistryHeader.CustomersFrom))
                Dim mypc As PCIDetail
                Dim sumBalHUF As Double = 0
                ' As for invoices, the PCIGroup total of the first settlement row is the divisor.
                For Each mypc In myPCICollection
                    sumBalHUF = mypc.PCIGroup.AmountHUF_Account
                    Exit For
                Next
                For Each mypc In myPCICollection
                    If mypc.MainType = "02-Bank" Or mypc.MainType = "03-Cassa" Or
                            mypc.MainType = "04-Compensation" Or mypc.MainType = "05-Ratediff" Then
                        Dim VATD As New VATReportDetail(Session)
                        ' Marks the row as coming from a registry. The unpaid matching further
                        ' down copies its RegistryHeader onto any VATReportNoPayDetail it
                        ' produces.
                        VATD.VATReportDetailRowType = eVATReportDetailRowType.efromRegistry
                        VATD.VATReport = vatrep
                        ' The cash-basis registry branch writes no output VAT, and it does not
                        ' look at InversState.
                        VATD.AmountVATOut = 0
                        VATD.AmountVATOutBase = 0
                        ' VAT is taken out of the gross amount, and the base is the remainder, so
                        ' VAT plus base always equals BruttoAmount. Example: 12,700 at 27% gives
                        ' 12,700 / 127 * 27 = 2,700 VAT and a base of 10,000.
                        VATD.AmountVATIn = Math.Round(RR.BruttoAmount / (100 + RR.VAT.KeyValuePercent) * RR.VAT.KeyValuePercent, 0, MidpointRounding.AwayFromZero)
                        VATD.AmountVATInBase = RR.BruttoAmount - VATD.AmountVATIn
                        ' The payment share is applied only after the gross split, and each amount
                        ' is rounded on its own.
                        VATD.AmountVATIn = Math.Round(VATD.AmountVATIn * (Math.Abs(mypc.BallanceHUF) / Math.Abs(sumBalHUF)), 0, MidpointRounding.AwayFromZero)
                        VATD.AmountVATInBase = Math.Round(VATD.AmountVATInBase * (Math.Abs(mypc.BallanceHUF) / Math.Abs(sumBalHUF)), 0, MidpointRounding.AwayFromZero)
                        VATD.VAT = RR.VAT
                        VATD.DocumentNumber = RR.RegistryHeader.DocumentNumber
                        VATD.Customers = RR.RegistryHeader.Customers
                        VATD.DateExecution = RR.RegistryHeader.F_DateExecution
                        VATD.PartnerType = ePartnerType.ePayabels
                        ' Payment date as VAT date, as in the cash-basis invoice branch, so each
                        ' payment falls into the period of its own date.
                        VATD.DateVAT = mypc.DateExecution
                        VATD.PayMode = RR.RegistryHeader.F_PayMode
                        ' Kept on the detail so that a VATReportNoPayDetail made from it can carry
                        ' the same registry.
                        VATD.RegistryHeader = RR.RegistryHeader
                        VATD.Note = RR.RegistryHeader.ShortName
                    End If
                Next
            Else
                ' Accrual branch: one detail row per registry row, with the full gross split.
                Dim VATD As New VATReportDetail(Session)
                VATD.VATReportDetailRowType = eVATReportDetailRowType.efromRegistry
                VATD.VATReport = vatrep
                ' Same gross split as in the cash branch. Example: 25,400 at 27% gives 25,400 /
                ' 127 * 27 = 5,400 VAT and a base of 20,000.
                VATD.AmountVATIn = Math.Round(RR.BruttoAmount / (100 + RR.VAT.KeyValuePercent) * RR.VAT.KeyValuePercent, 0, MidpointRounding.AwayFromZero)
                VATD.AmountVATInBase = RR.BruttoAmount - VATD.AmountVATIn
                ' For InversState rates the same amount is booked both as output and as input VAT:
                ' BruttoAmount * InversKeyValue on each side, with BruttoAmount as the base. This
                ' overwrites the input values computed just above. Example: 100,000 with
                ' InversKeyValue 0.27 gives 27,000 out and 27,000 in.
                If RR.VAT IsNot Nothing AndAlso RR.VAT.InversState = True Then
                    VATD.AmountVATOut = Math.Round(RR.BruttoAmount * RR.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                    VATD.AmountVATOutBase = RR.BruttoAmount
                    VATD.AmountVATIn = Math.Round(RR.BruttoAmount * RR.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                    VATD.AmountVATInBase = RR.BruttoAmount
                Else
                    ' Normal rates give input VAT only.
                    VATD.AmountVATOut = 0
                    VATD.AmountVATOutBase = 0
                End If
                VATD.VAT = RR.VAT
                VATD.DocumentNumber = RR.RegistryHeader.DocumentNumber
                VATD.Customers = RR.RegistryHeader.Customers
                VATD.DateExecution = RR.RegistryHeader.F_DateExecution
                VATD.PartnerType = ePartnerType.ePayabels
                ' The row's own DateVAT, the same field the query's date range was applied to.
                VATD.DateVAT = RR.DateVAT
                VATD.PayMode = RR.RegistryHeader.F_PayMode
                VATD.RegistryHeader = RR.RegistryHeader
                VATD.Note = RR.RegistryHeader.ShortName
            End If
        Next

        ' These are receivable VAT rows of GLDocumentType 1 entered directly in the ledger. Ledger
        ' documents made from an invoice (ImportedInvoice set) are left out, because their VAT
        ' already comes from InvoiceVATRows above.
        Dim GLRowsVatRowsCollection As XPCollection(Of GLRows) =
            New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse(" GLHeader.IsEditable=False and " &
                                                                "GLHeader.CustomersFrom=? and " &
                                                                " GLRowsTypeVAT=1 and GLHeader.GLDocumentType=1 and " &
                                                                " (isnull(GLHeader.ImportedInvoice)=True and PartnerType=0) and " &
                                                                " DateVAT>=? and DateVAT<=?",
                                                                vatrep.CustomersFrom, vatrep.DateFrom, DateAdd(DateInterval.Minute, 24 * 60 - 1, vatrep.DateTo.Date)))

        ' Ledger phase one: receivable VAT rows entered directly, always booked as output VAT.
        RaiseEvent InitWork(1, 1, GLRowsVatRowsCollection.Count)
        For Each GLRows As GLRows In GLRowsVatRowsCollection
            RaiseEvent DoWork()
            Dim VATD As New VATReportDetail(Session)
            ' Direct ledger entries are typed efromAccountDirect. Registry-created ledger rows
            ' further down use efromAccount instead.
            VATD.VATReportDetailRowType = eVATReportDetailRowType.efromAccountDirect
            VATD.VATReport = vatrep
            ' On a VAT row AmountHUF is the tax itself, so it goes straight to output VAT and the
            ' base is derived from it.
            VATD.AmountVATOut = GLRows.AmountHUF
            ' The base is the VAT amount divided by the rate's KeyValue. Example: 27,000 / 0.27
            ' gives 100,000.
            If GLRows.VAT.KeyValue <> 0 Then
                ' This uses Math.Round's default mode, half to even (2.5 becomes 2). The
                ' input-side sections round half away from zero.
                VATD.AmountVATOutBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.KeyValue, 0)
            Else
                ' A zero KeyValue cannot give the base by division, so the base is summed from the
                ' non-VAT rows (GLRowsTypeVAT 0) that share this VAT row's GLRowsGUID. Example:
                ' rows of 60,000 and 40,000 give a base of 100,000.
                VATD.AmountVATOutBase = 0
                Dim GLCollection As XPCollection(Of GLRows)
                GLCollection = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLRowsGUID=? and GLRowsTypeVAT=0", GLRows.GLRowsGUID))
                For Each GL As GLRows In GLCollection
                    VATD.AmountVATOutBase += GL.AmountHUF
                Next
            End If
            VATD.DocumentNumber = GLRows.GLHeader.DocumentNumber
            VATD.Customers = GLRows.Customer
            VATD.DateExecution = GLRows.GLHeader.DateExecution
            VATD.DateVAT = GLRows.DateVAT
            ' The header is cast to GLAccounts to reach its PaymentOption.
            VATD.PayMode = TryCast(GLRows.GLHeader, GLAccounts).PaymentOption.PayMode
            VATD.Note = GLRows.NoteRows
            ' Fixed to receivables, matching the PartnerType=0 filter of the query.
            VATD.PartnerType = ePartnerType.eReceivables
            VATD.VAT = GLRows.VAT

        Next

        ' These are payable VAT rows not created from a registry. Registry-created rows are
        ' handled by the next query; the two filters are exact complements on
        ' ImportedRegistryHeader and IsRegistryGLAccounts.
        Dim GLRowsTaxAccountCollection As XPCollection(Of GLRows) =
            New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse(" GLHeader.IsEditable=False and " &
                                                                "GLHeader.CustomersFrom=? and " &
                                                                " GLRowsTypeVAT=1 and GLHeader.GLDocumentType=1 and " &
                                                                " (isnull(GLHeader.ImportedRegistryHeader)=True and PartnerType=1 and GLHeader.IsRegistryGLAccounts=False) and " &
                                                                " DateVAT>=? and DateVAT<=?",
                                                                vatrep.CustomersFrom, vatrep.DateFrom, DateAdd(DateInterval.Minute, 24 * 60 - 1, vatrep.DateTo.Date)))

        ' Ledger phase two: payable VAT rows not created from a registry. Like registry rows,
        ' these can be split by payment.
        RaiseEvent InitWork(1, 1, GLRowsTaxAccountCollection.Count)
        ' Reassigned for every row. It holds the header as GLAccounts for the avowal type and the
        ' settlement lookup.
        Dim GLAccounts As GLAccounts = Nothing
        For Each GLRows As GLRows In GLRowsTaxAccountCollection
            RaiseEvent DoWork()
            GLAccounts = TryCast(GLRows.GLHeader, GLAccounts)
            ' The ledger document's avowal type decides between payment shares and a single whole
            ' row.
            If GLAccounts.VATAvowalType = eVATAvowalType.eFinancial Then
                ' Settlements on the payables side, keyed by the ledger header's ConnectInfo,
                ' partner and company.
                Dim myPCICollection As XPCollection(Of PCIDetail) = New XPCollection(Of PCIDetail)(Session, CriteriaOperator.Parse("GetDate(DateExecution)<=? and " &
                                                                                                " PartnerType=? and " &
                                                                                                " ConnectInfo=? and " &
                                                                                                " Customers=? and " &
                                                                                                " CustomersFrom=?",
                                                                                               vatrep.DateTo.Date, ePartnerType.ePayabels, GLAccounts.ConnectInfo, GLAccounts.Customers, GLAccounts.CustomersFrom))
                Dim mypc As PCIDetail
                Dim sumBalHUF As Double = 0
                ' The PCIGroup total of the first settlement is the divisor, as in the sections
                ' above.
                For Each mypc In myPCICollection
                    sumBalHUF = mypc.PCIGroup.AmountHUF_Account
                    Exit For
                Next
                For Each mypc In myPCICollection
                    If mypc.MainType = "02-Bank" Or mypc.MainType = "03-Cassa" Or
                            mypc.MainType = "04-Compensation" Or mypc.MainType = "05-Ratediff" Then
                        Dim VATD As New VATReportDetail(Session)
                        VATD.VATReportDetailRowType = eVATReportDetailRowType.efromAccountDirect
                        VATD.VATReport = vatrep
                        ' Unscaled input VAT. The payment share is applied to it at the end of
                        ' this block.
                        VATD.AmountVATIn = GLRows.AmountHUF
                        If GLRows.VAT.KeyValue <> 0 Then
                            VATD.AmountVATInBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                        Else
                            VATD.AmountVATInBase = 0
                            Dim GLCollection As XPCollection(Of GLRows)
                            ' Zero-rate fallback: the base is summed from the non-VAT rows with
                            ' the same GLRowsGUID.
                            GLCollection = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLRowsGUID=? and GLRowsTypeVAT=0", GLRows.GLRowsGUID))
                            For Each GL As GLRows In GLCollection
                                VATD.AmountVATInBase += GL.AmountHUF
                            Next
                        End If
                        VATD.DocumentNumber = GLRows.GLHeader.DocumentNumber
                        VATD.Customers = GLRows.Customer
                        VATD.DateExecution = GLRows.GLHeader.DateExecution
                        VATD.DateVAT = GLRows.DateVAT
                        VATD.PayMode = TryCast(GLRows.GLHeader, GLAccounts).PaymentOption.PayMode
                        VATD.Note = GLRows.NoteRows
                        ' Copied from the row, which the query restricts to PartnerType 1.
                        VATD.PartnerType = GLRows.PartnerType
                        VATD.VAT = GLRows.VAT
                        ' For InversState rates the row is booked on both sides. Output VAT equals
                        ' the input VAT, and both bases come from InversKeyValue, replacing the
                        ' KeyValue base. Example: 27,000 at InversKeyValue 0.27 gives 100,000 as
                        ' each base. With InversKeyValue 0, neither base is assigned in this
                        ' block.
                        If GLRows.VAT.InversState = True Then
                            VATD.AmountVATOut = GLRows.AmountHUF
                            If GLRows.VAT.InversKeyValue <> 0 Then
                                VATD.AmountVATOutBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                            End If
                            If GLRows.VAT.InversKeyValue <> 0 Then
                                VATD.AmountVATInBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                            End If
                        End If
                        ' The payment share is applied last, after the InversState amounts are
                        ' set, so all four amounts are scaled by the same ratio.
                        VATD.AmountVATOut = Math.Round(VATD.AmountVATOut * (Math.Abs(mypc.BallanceHUF) / Math.Abs(sumBalHUF)), 0, MidpointRounding.AwayFromZero)
                        VATD.AmountVATOutBase = Math.Round(VATD.AmountVATOutBase * (Math.Abs(mypc.BallanceHUF) / Math.Abs(sumBalHUF)), 0, MidpointRounding.AwayFromZero)
                        VATD.AmountVATIn = Math.Round(VATD.AmountVATIn * (Math.Abs(mypc.BallanceHUF) / Math.Abs(sumBalHUF)), 0, MidpointRounding.AwayFromZero)
                        VATD.AmountVATInBase = Math.Round(VATD.AmountVATInBase * (Math.Abs(mypc.BallanceHUF) / Math.Abs(sumBalHUF)), 0, MidpointRounding.AwayFromZero)
                    End If
                Next
            Else
                ' Accrual branch: the same amounts as in the cash branch without payment scaling,
                ' dated by the row's DateVAT.
                Dim VATD As New VATReportDetail(Session)
                VATD.VATReportDetailRowType = eVATReportDetailRowType.efromAccountDirect
                VATD.VATReport = vatrep
                VATD.AmountVATIn = GLRows.AmountHUF
                If GLRows.VAT.KeyValue <> 0 Then
                    VATD.AmountVATInBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                Else
                    VATD.AmountVATInBase = 0
                    Dim GLCollection As XPCollection(Of GLRows)
                    GLCollection = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLRowsGUID=? and GLRowsTypeVAT=0", GLRows.GLRowsGUID))
                    For Each GL As GLRows In GLCollection
                        VATD.AmountVATInBase += GL.AmountHUF
                    Next
                End If
                VATD.DocumentNumber = GLRows.GLHeader.DocumentNumber
                VATD.Customers = GLRows.Customer
                VATD.DateExecution = GLRows.GLHeader.DateExecution
                VATD.DateVAT = GLRows.DateVAT
                VATD.PayMode = TryCast(GLRows.GLHeader, GLAccounts).PaymentOption.PayMode
                VATD.Note = GLRows.NoteRows
                VATD.PartnerType = GLRows.PartnerType
                VATD.VAT = GLRows.VAT
                ' Same two-sided booking for InversState rates as in the cash branch.
                If GLRows.VAT.InversState = True Then
                    VATD.AmountVATOut = GLRows.AmountHUF
                    If GLRows.VAT.InversKeyValue <> 0 Then
                        VATD.AmountVATOutBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                    End If
                    If GLRows.VAT.InversKeyValue <> 0 Then
                        VATD.AmountVATInBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                    End If
                End If
            End If
        Next

        ' These are payable VAT rows of ledger documents created from a registry. They are typed
        ' efromAccount and are never split by payment.
        Dim GLRowsRegistryTaxAccountCollection As XPCollection(Of GLRows) =
            New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse(" GLHeader.IsEditable=False and " &
                                                                "GLHeader.CustomersFrom=? and " &
                                                                " GLRowsTypeVAT=1 and GLHeader.GLDocumentType=1 and " &
                                                                " (isnull(GLHeader.ImportedRegistryHeader)=False and PartnerType=1 and GLHeader.IsRegistryGLAccounts=True) and " &
                                                                " DateVAT>=? and DateVAT<=?",
                                                                vatrep.CustomersFrom, vatrep.DateFrom, DateAdd(DateInterval.Minute, 24 * 60 - 1, vatrep.DateTo.Date)))
        ' Ledger phase three: payable VAT rows of registry-created ledger documents, always taken
        ' whole.
        RaiseEvent InitWork(1, 1, GLRowsRegistryTaxAccountCollection.Count)
        For Each GLRows As GLRows In GLRowsRegistryTaxAccountCollection
            RaiseEvent DoWork()
            Dim VATD As New VATReportDetail(Session)
            VATD.VATReportDetailRowType = eVATReportDetailRowType.efromAccount
            VATD.VATReport = vatrep
            VATD.AmountVATIn = GLRows.AmountHUF
            ' The base comes from KeyValue, or is summed from the non-VAT rows with the same
            ' GLRowsGUID when the rate is zero.
            If GLRows.VAT.KeyValue <> 0 Then
                VATD.AmountVATInBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
            Else
                VATD.AmountVATInBase = 0
                Dim GLCollection As XPCollection(Of GLRows)
                GLCollection = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLRowsGUID=? and GLRowsTypeVAT=0", GLRows.GLRowsGUID))
                For Each GL As GLRows In GLCollection
                    VATD.AmountVATInBase += GL.AmountHUF
                Next
            End If
            VATD.DocumentNumber = GLRows.GLHeader.DocumentNumber
            VATD.Customers = GLRows.Customer
            VATD.DateExecution = GLRows.GLHeader.DateExecution
            VATD.DateVAT = GLRows.DateVAT
            VATD.PayMode = TryCast(GLRows.GLHeader, GLAccounts).PaymentOption.PayMode
            VATD.Note = GLRows.NoteRows
            VATD.PartnerType = GLRows.PartnerType
            VATD.VAT = GLRows.VAT
            ' InversState rates are booked on both sides, as for direct payable entries.
            If GLRows.VAT.InversState = True Then
                VATD.AmountVATOut = GLRows.AmountHUF
                If GLRows.VAT.InversKeyValue <> 0 Then
                    VATD.AmountVATOutBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                End If
                If GLRows.VAT.InversKeyValue <> 0 Then
                    VATD.AmountVATInBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                End If
            End If

        Next

        ' Cash documents (GLDocumentType 3) with a VAT rate. A positive OutAmountHUF means money
        ' paid out, so the row counts as input VAT on the payables side. Anything else is output
        ' VAT on the receivables side.
        Dim GLRowsIncashTaxAccountCollection As XPCollection(Of GLRows) =
            New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLHeader.IsEditable=False and " &
                                                                "GLHeader.CustomersFrom=? and " &
                                                                " GLRowsTypeVAT=1 and GLHeader.GLDocumentType=3 and " &
                                                                " DateVAT>=? and DateVAT<=? and isnull(VAT)=False",
                                                                vatrep.CustomersFrom, vatrep.DateFrom, DateAdd(DateInterval.Minute, 24 * 60 - 1, vatrep.DateTo.Date)))
        ' Cash phase: one detail row for each VAT row of a cash document.
        RaiseEvent InitWork(1, 1, GLRowsIncashTaxAccountCollection.Count)
        For Each GLRows As GLRows In GLRowsIncashTaxAccountCollection
            RaiseEvent DoWork()
            Dim VATD As New VATReportDetail(Session)
            VATD.VATReportDetailRowType = eVATReportDetailRowType.efromCassa
            VATD.VATReport = vatrep
            ' An OutAmountHUF of zero or below sends the row to the output side.
            If GLRows.OutAmountHUF > 0 Then
                VATD.AmountVATIn = GLRows.AmountHUF
                VATD.AmountVATIn = GLRows.AmountHUF
                If GLRows.VAT.KeyValue <> 0 Then
                    VATD.AmountVATInBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                Else
                    VATD.AmountVATInBase = 0
                    Dim GLCollection As XPCollection(Of GLRows)
                    GLCollection = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLRowsGUID=? and GLRowsTypeVAT=0", GLRows.GLRowsGUID))
                    For Each GL As GLRows In GLCollection
                        VATD.AmountVATInBase += GL.AmountHUF
                    Next
                End If
                ' ConnectInfo is appended because one cash document can carry VAT for several
                ' connected documents.
                VATD.DocumentNumber = GLRows.GLHeader.DocumentNumber & ", " & GLRows.ConnectInfo
                VATD.Customers = GLRows.Customer
                VATD.DateExecution = GLRows.GLHeader.DateExecution
                VATD.DateVAT = GLRows.DateVAT
                ' Cash rows always get PayMode InCash, whatever the document's payment option.
                VATD.PayMode = ePayMode.InCash
                ' The row note falls back to the header note when the row's own note is empty.
                If String.IsNullOrEmpty(GLRows.NoteRows) = False Then
                    VATD.Note = GLRows.NoteRows
                Else
                    VATD.Note = GLRows.GLHeader.NoteHeader
                End If
                ' Paid-out cash rows belong to the payables side, so they also take part in the
                ' unpaid matching.
                VATD.PartnerType = ePartnerType.ePayabels
                VATD.VAT = GLRows.VAT
                ' Two-sided booking for InversState rates applies to paid-out rows only. Received
                ' cash rows never get it.
                If GLRows.VAT.InversState = True Then
                    VATD.AmountVATOut = GLRows.AmountHUF
                    If GLRows.VAT.InversKeyValue <> 0 Then
                        VATD.AmountVATOutBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                    End If
                    If GLRows.VAT.InversKeyValue <> 0 Then
                        VATD.AmountVATInBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero)
                    End If
                End If
            Else
                ' Received cash: output VAT, with the base rounded half to even, as for receivable
                ' ledger rows.
                VATD.AmountVATOut = GLRows.AmountHUF
                If GLRows.VAT.KeyValue <> 0 Then
                    VATD.AmountVATOutBase = Math.Round(GLRows.AmountHUF / GLRows.VAT.KeyValue, 0)
                Else
                    VATD.AmountVATOutBase = 0
                    Dim GLCollection As XPCollection(Of GLRows)
                    GLCollection = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLRowsGUID=? and GLRowsTypeVAT=0", GLRows.GLRowsGUID))
                    For Each GL As GLRows In GLCollection
                        VATD.AmountVATOutBase += GL.AmountHUF
                    Next
                End If
                ' The same document-and-ConnectInfo number as on the paid-out side.
                VATD.DocumentNumber = GLRows.GLHeader.DocumentNumber & ", " & GLRows.ConnectInfo
                VATD.Customers = GLRows.Customer
                VATD.DateExecution = GLRows.GLHeader.DateExecution
                VATD.DateVAT = GLRows.DateVAT
                VATD.PayMode = ePayMode.InCash
                If String.IsNullOrEmpty(GLRows.NoteRows) = False Then
                    VATD.Note = GLRows.NoteRows
                Else
                    VATD.Note = GLRows.GLHeader.NoteHeader
                End If
                VATD.PartnerType = ePartnerType.eReceivables
                VATD.VAT = GLRows.VAT
            End If
        Next

        ' Set for each row when the row hits one of the rate's VAT accounts.
        Dim mIsFound As Boolean = False

        ' General ledger documents (GLDocumentType 0) have no VAT row flag. A row is taken only
        ' when it is posted to the VAT account that the rate maps to for the document's year.
        Dim VATDAccCollection As XPCollection(Of GLRows) =
            New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLHeader.IsEditable=False and " &
                                                                "GLHeader.CustomersFrom=? and " &
                                                                " GLHeader.GLDocumentType=0 and " &
                                                                " GetDate(GLHeader.DateExecution)>=? and GetDate(GLHeader.DateExecution)<=? and " &
                                                                "isnull(VAT)=False",
                                                                vatrep.CustomersFrom, vatrep.DateFrom.Date, vatrep.DateTo.Date))
        ' General ledger phase. The period is applied by date part to the header's DateExecution,
        ' because these rows are not filtered on DateVAT.
        RaiseEvent InitWork(1, 1, VATDAccCollection.Count)
        For Each GLRows As GLRows In VATDAccCollection
            RaiseEvent DoWork()
            ' Reset for each row before the two account tests.
            mIsFound = False
            ' A row debiting the input account and crediting the output account matches both, and
            ' it then carries both input and output amounts.
            If GLRows.DebitChartOfAccounts.AccountNumber = GLRows.VAT.GetChartOfAccounts(GLRows.GLHeader.DateExecution.Year, eVATMode.eIn).AccountNumber Then
                mIsFound = True
            End If
            If GLRows.CreditChartOfAccounts.AccountNumber = GLRows.VAT.GetChartOfAccounts(GLRows.GLHeader.DateExecution.Year, eVATMode.eOut).AccountNumber Then
                mIsFound = True
            End If
            If mIsFound = True Then
                Dim VATD As New VATReportDetail(Session)
                VATD.VATReportDetailRowType = eVATReportDetailRowType.efromMixed
                VATD.VATReport = vatrep
                ' The two tests are repeated to decide which side receives the amount. A row may
                ' fill one side or both.
                If GLRows.DebitChartOfAccounts.AccountNumber = GLRows.VAT.GetChartOfAccounts(GLRows.GLHeader.DateExecution.Year, eVATMode.eIn).AccountNumber Then
                    VATD.AmountVATIn = GLRows.AmountHUF
                    ' With a zero KeyValue the base is 0 here. Unlike the other sections, no
                    ' GLRowsGUID rows are summed.
                    VATD.AmountVATInBase = If(GLRows.VAT.KeyValue <> 0, Math.Round(GLRows.AmountHUF / GLRows.VAT.KeyValue, 0, MidpointRounding.AwayFromZero), 0)
                End If
                If GLRows.CreditChartOfAccounts.AccountNumber = GLRows.VAT.GetChartOfAccounts(GLRows.GLHeader.DateExecution.Year, eVATMode.eOut).AccountNumber Then
                    VATD.AmountVATOut = GLRows.AmountHUF
                    VATD.AmountVATOutBase = If(GLRows.VAT.KeyValue <> 0, Math.Round(GLRows.AmountHUF / GLRows.VAT.KeyValue, 0, MidpointRounding.AwayFromZero), 0)
                End If
                ' ConnectInfo is appended, as for cash rows.
                VATD.DocumentNumber = GLRows.GLHeader.DocumentNumber & ", " & GLRows.ConnectInfo
                VATD.DateExecution = GLRows.GLHeader.DateExecution
                ' These rows get DateExecution as DateVAT. Customers is left unset, so they group
                ' under no partner below.
                VATD.DateVAT = GLRows.GLHeader.DateExecution
                ' No payment option applies, so PayMode stays NotSet.
                VATD.PayMode = ePayMode.NotSet
                If String.IsNullOrEmpty(GLRows.NoteRows) = False Then
                    VATD.Note = GLRows.NoteRows
                Else
                    VATD.Note = GLRows.GLHeader.NoteHeader
                End If
                ' eNotSet keeps these rows out of the payables matching, which reads PartnerType 1
                ' only. It also gives them their own rate groups.
                VATD.PartnerType = ePartnerType.eNotSet
                VATD.VAT = GLRows.VAT
            End If
        Next
        ' All detail rows are written here. The grouping and matching below read them back,
        ' several of them through XPQuery, which queries the database.
        Session.CommitChanges()

        ' The totals are rebuilt from the rate/partner groups, so they always equal the sum of
        ' VATReportGroup rows.
        vatrep.TotalAmountIn = 0
        ' Both totals start from zero, so a rerun does not add to the old values.
        vatrep.TotalAmountOut = 0
        Dim i As Long = 0
        ' Groups this report's detail rows in memory by rate and partner side. Example: two 27%
        ' receivable rows with 10,800 and 16,200 output VAT form one group of 27,000.
        Dim VATGrouped = (From _VATD As VATReportDetail In vatrep.VATReportDetail
                          Where _VATD.VATReport.Oid = vatrep.Oid
                          Group By _VATD.VAT, _VATD.PartnerType Into g = Group
                          Select VAT, PartnerType,
                                 AmountVATIn = g.Sum(Function(inv) inv.AmountVATIn),
                                 AmountVATInBase = g.Sum(Function(inv) inv.AmountVATInBase),
                                 AmountVATOut = g.Sum(Function(inv) inv.AmountVATOut),
                                 AmountVATOutBase = g.Sum(Function(inv) inv.AmountVATOutBase))
        ' Each group gives one VATReportGroup row and adds its VAT to the report totals. Bases are
        ' not totalled on the report.
        For Each repdet In VATGrouped
            Dim vatreportgroup As VATReportGroup = New VATReportGroup(Session)
            vatreportgroup.VATReport = vatrep
            vatreportgroup.VAT = repdet.VAT
            vatreportgroup.PartnerType = repdet.PartnerType
            vatreportgroup.AmountVATIn = repdet.AmountVATIn
            vatreportgroup.AmountVATInBase = repdet.AmountVATInBase
            vatreportgroup.AmountVATOut = repdet.AmountVATOut
            vatreportgroup.AmountVATOutBase = repdet.AmountVATOutBase
            vatreportgroup.Save()
            vatrep.TotalAmountOut += repdet.AmountVATOut
            vatrep.TotalAmountIn += repdet.AmountVATIn
        Next
        ' Writes the group rows and the new totals on the report.
        Session.CommitChanges()

        ' Open items on the payables side are summed per company, partner, currency and
        ' ConnectInfo. Document entries ("01-Account") count up to the end of DateTo. Settlements
        ' count only when dated strictly before the report's DateVAT, so a payment on or after
        ' that date leaves the item open.
        Dim PCic = (From _PCI In New XPQuery(Of PCIDetail)(Session)
                    Where (_PCI.DateExecution <= DateAdd(DateInterval.Minute, 24 * 60 - 1, vatrep.DateTo.Date) And
                            _PCI.Customers IsNot Nothing And
                            _PCI.ConnectInfo IsNot Nothing And
                            _PCI.PartnerType = 1 And _PCI.MainType = "01-Account") Or
                          (_PCI.DateExecution < vatrep.DateVAT And
                            _PCI.Customers IsNot Nothing And
                            _PCI.ConnectInfo IsNot Nothing And
                            _PCI.PartnerType = 1 And _PCI.MainType <> "01-Account")
                    Group By _PCI.CustomersFrom, _PCI.Customers, _PCI.PartnerType, _PCI.CurrencyName, _PCI.ConnectInfo Into g = Group
                    Order By PartnerType, CurrencyName, CustomersFrom, Customers, ConnectInfo
                    Select CustomersFrom, Customers, PartnerType, ConnectInfo, CurrencyName, BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF), BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV))

        ' Count runs the grouped query to size this phase. The loop below runs it again to read
        ' the groups.
        RaiseEvent InitWork(1, 1, PCic.Count)
        ' The payable detail rows are loaded once into a list sorted by partner name and document
        ' number. Each open-item group is then matched against the whole list.
        Dim ListOfinv As New ArrayList
        ' Only payable detail rows of this report take part, so receivable and eNotSet rows are
        ' never marked unpaid.
        Dim VATDetCollection As XPCollection(Of VATReportDetail) =
            New XPCollection(Of VATReportDetail)(Session, CriteriaOperator.Parse("VATReport=? and PartnerType=1",
                                                                                 vatrep))
        ' Sorted by partner FullName, then by DocumentNumber. Every group still scans the whole
        ' list, so the order only decides the order in which unpaid copies are created.
        VATDetCollection.Sorting.Add(New SortProperty("Customers.FullName", DevExpress.Xpo.DB.SortingDirection.Ascending))
        VATDetCollection.Sorting.Add(New SortProperty("DocumentNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))
        For Each VATD As VATReportDetail In VATDetCollection
            ListOfinv.Add(VATD)
        Next
        ' Every open-item group is compared with every payable detail row, so the work grows with
        ' groups times details.
        For Each PCI In PCic
            RaiseEvent DoWork()
            For Each VATD As VATReportDetail In ListOfinv

                ' Groups or details without a partner are never matched.
                If PCI.Customers IsNot Nothing AndAlso VATD.Customers IsNot Nothing Then
                    ' The match is on partner FullName, not Oid, and on ConnectInfo equal to
                    ' DocumentNumber. Two partners with the same FullName therefore match each
                    ' other's documents.
                    If PCI.Customers.FullName = VATD.Customers.FullName And
                        PCI.ConnectInfo = VATD.DocumentNumber Then
                        ' A non-zero open balance adds a VATReportNoPayDetail copy of the detail
                        ' row for this report.
                        If PCI.BallanceHUF <> 0 Then
                            ' The detail is fetched by key from this Session before its NoPay
                            ' fields are changed.
                            Dim VATD1 As VATReportDetail = Session.GetObjectByKey(Of VATReportDetail)(VATD.Oid)
                            ' An open balance sets the detail's NoPay amounts to zero, and the
                            ' unpaid amounts go to the VATReportNoPayDetail row instead.
                            VATD1.AmountVATInNoPay = 0
                            VATD1.AmountVATInBaseNoPay = 0
                            Dim VATDNopay As New VATReportNoPayDetail(Session)
                            ' The copy takes the input amounts only. The detail's output amounts
                            ' are not copied.
                            VATDNopay.VATReport = vatrep
                            VATDNopay.VAT = VATD1.VAT
                            VATDNopay.AmountVATIn = VATD1.AmountVATIn
                            VATDNopay.AmountVATInBase = VATD1.AmountVATInBase
                            VATDNopay.Customers = VATD1.Customers
                            VATDNopay.DateExecution = VATD1.DateExecution
                            VATDNopay.DateVAT = VATD1.DateVAT
                            VATDNopay.DocumentNumber = VATD1.DocumentNumber
                            VATDNopay.Note = VATD1.Note
                            VATDNopay.PartnerType = ePartnerType.ePayabels
                            VATDNopay.PayMode = VATD1.PayMode
                            VATDNopay.RegistryHeader = VATD1.RegistryHeader

                        Else
                            ' A zero balance means the item was settled before the report's
                            ' DateVAT, and the detail's full input VAT and base are stored as its
                            ' NoPay amounts. When a detail matches several groups, the last group
                            ' in loop order decides its NoPay values.
                            Dim VATD1 As VATReportDetail = Session.GetObjectByKey(Of VATReportDetail)(VATD.Oid)
                            VATD1.AmountVATInNoPay = VATD.AmountVATIn
                            VATD1.AmountVATInBaseNoPay = VATD.AmountVATInBase
                        End If
                    End If
                End If

            Next
        Next
        ' Writes the NoPay rows and the changed detail rows.
        Session.CommitChanges()

        ' The tariff-code lists are cleared with direct SQL by report Oid before they are rebuilt
        ' below. This runs only for the three supported dialects.
        Select Case GLOBAL_SQLType
            Case eSQLType.MSSQL, eSQLType.MySQL
                ' The report's Oid is formatted into the statement as a quoted literal.
                ' VATReport07 is rebuilt below from invoices with output bases, and VATReport08
                ' from registries with input bases.
                Session.ExecuteNonQuery(String.Format("delete from VATReport07 where VATReport='{0}'", vatrep.Oid))
                Session.ExecuteNonQuery(String.Format("delete from VATReport08 where VATReport='{0}'", vatrep.Oid))
                ' Commits right after the deletes, before any new tariff rows exist in the
                ' Session.
                Session.CommitChanges()
            Case eSQLType.PostgreSQL
                ' PostgreSQL needs the table and column names double-quoted.
                Session.ExecuteNonQuery(String.Format("delete from ""VATReport07"" where ""VATReport""='{0}'", vatrep.Oid))
                Session.ExecuteNonQuery(String.Format("delete from ""VATReport08"" where ""VATReport""='{0}'", vatrep.Oid))
                Session.CommitChanges()
        End Select
        ' Selects invoice rows with an InversState rate on final, numbered invoices of the
        ' report's company, dated within the period and linked to an order row. Their Weight_NAV
        ' is recomputed below before the tariff grouping reads it.
        Dim myInvoiceRowsCollection As XPCollection(Of InvoiceRows) =
            New XPCollection(Of InvoiceRows)(Session,
                                             CriteriaOperator.Parse("VAT.InversState=True and " &
                                                                    "GetDate(InvoiceHeader.DateExecution)>=? and " &
                                                                    "GetDate(InvoiceHeader.DateExecution)<=? and " &
                                                                    "InvoiceHeader.IsEditable=False and " &
                                                                    "InvoiceHeader.DocumentNumber !='' and " &
                                                                    "InvoiceHeader.CustomersFrom.Oid=? and " &
                                                                    "IsNull(OrderInRows)=False", vatrep.DateFrom.Date, vatrep.DateTo.Date, vatrep.CustomersFrom.Oid))
        Dim InvRow As InvoiceRows
        ' Weight accumulator, reset for each invoice row.
        Dim tmpWeight As Double = 0
        For Each InvRow In myInvoiceRowsCollection
            tmpWeight = 0
            If InvRow.OrderInRows IsNot Nothing Then
                ' The stock-out/stock-in pairings of the invoice row's order row. Each pairing
                ' gives a stock-in row and the quantity taken from it.
                Dim mySORIRCollection As XPCollection(Of StorageOutRowsInRows) =
    New XPCollection(Of StorageOutRowsInRows)(Session,
                                                     CriteriaOperator.Parse("StorageOutRows.OrderInRows=?",
                                                                            InvRow.OrderInRows))
                For Each SORIR As StorageOutRowsInRows In mySORIRCollection
                    ' When a delivery note row stands behind the stock-in row, it is the weight
                    ' source.
                    If SORIR.StorageInRows.DeliveryNoteInRows IsNot Nothing Then
                        ' Delivery note rows in "to" or "kg" are rewritten so that Weight holds
                        ' the total weight: QTT * 1000 for "to", QTT for "kg". This change is
                        ' saved on the delivery note row itself.
                        Select Case SORIR.StorageInRows.DeliveryNoteInRows.Units.ShortName
                            Case "to"
                                SORIR.StorageInRows.DeliveryNoteInRows.WeightMode = eWeightMode.eTotalWeightperQuantity
                                SORIR.StorageInRows.DeliveryNoteInRows.Weight = SORIR.StorageInRows.DeliveryNoteInRows.QTT * 1000
                                SORIR.StorageInRows.DeliveryNoteInRows.Save()
                            Case "kg"
                                SORIR.StorageInRows.DeliveryNoteInRows.WeightMode = eWeightMode.eTotalWeightperQuantity
                                SORIR.StorageInRows.DeliveryNoteInRows.Weight = SORIR.StorageInRows.DeliveryNoteInRows.QTT
                                SORIR.StorageInRows.DeliveryNoteInRows.Save()
                        End Select
                        ' The weight per unit on the delivery note, times the quantity taken out,
                        ' gives the weight this invoice row carries. Example: Weight 2,500 for QTT
                        ' 2.5, with 1 taken out, gives 1,000.
                        tmpWeight += SORIR.StorageInRows.DeliveryNoteInRows.Weight / SORIR.StorageInRows.DeliveryNoteInRows.QTT * SORIR.QTT
                    Else
                        ' Without a delivery note row, only a positive stored weight on the
                        ' stock-in row adds anything.
                        If SORIR.StorageInRows.Weight > 0 Then
                            ' Stock-in weight per unit times the quantity taken. Example: Weight
                            ' 500 for QTT 10, with 4 taken, adds 200.
                            tmpWeight += SORIR.StorageInRows.Weight / SORIR.StorageInRows.QTT * SORIR.QTT

                        End If
                    End If
                Next
                ' The summed weight replaces Weight_NAV, even when nothing was added and the sum
                ' is 0.
                InvRow.Weight_NAV = tmpWeight
            End If
        Next

        ' Writes Weight_NAV and the delivery note changes before the grouped query, which reads
        ' them from the database.
        Session.CommitChanges()

        ' Groups invoice rows with an InversState rate, a tariff NAVCode and InvoiceTypeBase 2 by
        ' partner, tariff and invoice day, and sums Weight_NAV and SumPriceHUF. Example: two rows
        ' of one partner, tariff and day with weights 1,000 and 500 give one VATReport07 row with
        ' weight 1,500.
        Dim iInvoiceRows = (From _IRW In New XPQuery(Of InvoiceRows)(Session)
                            Where _IRW.OrderInRows IsNot Nothing And
                                _IRW.OrderInRows.Products.CustomsTariff IsNot Nothing And
                                String.IsNullOrEmpty(_IRW.OrderInRows.Products.CustomsTariff.NAVCode) = False And
                                _IRW.InvoiceHeader.DateExecution.Date >= vatrep.DateFrom.Date And
                                _IRW.InvoiceHeader.DateExecution.Date <= vatrep.DateTo.Date And
                                _IRW.InvoiceHeader.CustomersFrom.Oid = vatrep.CustomersFrom.Oid And
                               _IRW.VAT.InversState = True And
                               _IRW.InvoiceHeader.IsEditable = False And
                               String.IsNullOrEmpty(_IRW.InvoiceHeader.DocumentNumber) = False And
                              _IRW.InvoiceHeader.InvoiceType.InvoiceTypeBase = 2
                            Group By Customers = _IRW.InvoiceHeader.Customers,
                                     CustomsTariff = _IRW.OrderInRows.Products.CustomsTariff,
                                     Year = _IRW.InvoiceHeader.DateExecution.Year,
                                     Month = _IRW.InvoiceHeader.DateExecution.Month,
                                     Day = _IRW.InvoiceHeader.DateExecution.Day Into g = Group
                            Select Customers, CustomTariff = CustomsTariff, DateExecutionYear = Year, DateExecutionMonth = Month, DateExecutionDay = Day, Weight = (g.Sum(Function(inv) inv.Weight_NAV)), Amount = (g.Sum(Function(inv) inv.SumPriceHUF)))


        ' Opens the progress phase for the invoice tariff rows, one step per group.
        RaiseEvent InitWork(1, 1, iInvoiceRows.Count)
        For Each inv In iInvoiceRows
            RaiseEvent DoWork()
            Dim VATRep7 As New VATReport07(Session)
            VATRep7.VATReport = vatrep
            ' The date is rebuilt from the year, month and day keys of the group, so it carries no
            ' time part.
            VATRep7.DateExecution = New Date(inv.DateExecutionYear, inv.DateExecutionMonth, inv.DateExecutionDay)
            VATRep7.Customers = inv.Customers
            VATRep7.CustomsTariffs = inv.CustomTariff
            VATRep7.Weight = inv.Weight
            ' The summed net price becomes the output base without rounding.
            VATRep7.AmountVATOutBase = inv.Amount
        Next
        ' Writes the VATReport07 rows.
        Session.CommitChanges()

        ' Delivery note links to registry-controlling rows whose registry header has its F_DateVAT
        ' inside the period.
        Dim DNIRRFC As XPCollection(Of DeliveryNoteInRRFC) = New XPCollection(Of DeliveryNoteInRRFC)(Session,
                                                                                CriteriaOperator.Parse("GetDate(RegistryRowsFinancialControlling.RegistryHeader.F_DateVAT)>=? and " &
                "GetDate(RegistryRowsFinancialControlling.RegistryHeader.F_DateVAT)<=?",
                vatrep.DateFrom.Date,
                vatrep.DateTo.Date))
        For Each dnirr As DeliveryNoteInRRFC In DNIRRFC
            ' Only a registry with exactly one financial row passes its rate to the delivery note
            ' row. With several rows, the note row keeps its own VAT.
            If dnirr.RegistryRowsFinancialControlling.RegistryHeader.RegistryRowsFinancial.Count = 1 Then
                dnirr.DeliveryNoteInRows.VAT = dnirr.RegistryRowsFinancialControlling.RegistryHeader.RegistryRowsFinancial(0).VAT
            End If
        Next
        ' Commits the copied rates before the next query, which filters on the delivery note row's
        ' InversState.
        Session.CommitChanges()

        ' Selects links with an InversState rate on the delivery note row, a tariff NAVCode and a
        ' final, numbered delivery note. It groups them by registry partner, tariff and VAT date,
        ' and sums the delivery note weights and the controlling amounts.
        Dim DNIRRRFC_INV = (From _DNIRRFC In New XPQuery(Of DeliveryNoteInRRFC)(Session)
                            Where _DNIRRFC.RegistryRowsFinancialControlling.RegistryHeader IsNot Nothing And
                                _DNIRRFC.DeliveryNoteInRows.Products.CustomsTariff IsNot Nothing And
                                String.IsNullOrEmpty(_DNIRRFC.DeliveryNoteInRows.Products.CustomsTariff.NAVCode) = False And
                                _DNIRRFC.RegistryRowsFinancialControlling.RegistryHeader.F_DateVAT.Date >= vatrep.DateFrom.Date And
                                _DNIRRFC.RegistryRowsFinancialControlling.RegistryHeader.F_DateVAT.Date <= vatrep.DateTo.Date And
                               _DNIRRFC.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom.Oid = vatrep.CustomersFrom.Oid And
                              _DNIRRFC.DeliveryNoteInRows.VAT.InversState = True And
                                _DNIRRFC.DeliveryNoteInRows.DeliveryNoteInHeader.IsEditable = False And
                               String.IsNullOrEmpty(_DNIRRFC.DeliveryNoteInRows.DeliveryNoteInHeader.DocumentNumber) = False
                            Group By Customers = _DNIRRFC.RegistryRowsFinancialControlling.RegistryHeader.Customers,
                                     CustomsTariff = _DNIRRFC.DeliveryNoteInRows.Products.CustomsTariff,
                                     [Date] = _DNIRRFC.RegistryRowsFinancialControlling.RegistryHeader.F_DateVAT.Date Into g = Group
                            Select Customers, CustomTariff = CustomsTariff, DateExecution = [Date], Weight = (g.Sum(Function(inv) inv.DeliveryNoteInRows.Weight)), Amount = (g.Sum(Function(inv) inv.RegistryRowsFinancialControlling.Amount)))


        ' Opens the progress phase for the registry tariff rows, one step per group.
        RaiseEvent InitWork(1, 1, DNIRRRFC_INV.Count)
        For Each inv In DNIRRRFC_INV
            RaiseEvent DoWork()
            Dim VATRep8 As New VATReport08(Session)
            VATRep8.VATReport = vatrep
            ' The registry's VAT date, already cut to its date part by the grouping.
            VATRep8.DateExecution = inv.DateExecution
            VATRep8.Customers = inv.Customers
            VATRep8.CustomsTariffs = inv.CustomTariff
            VATRep8.Weight = inv.Weight
            ' The summed registry amounts are rounded half away from zero to whole units.
            VATRep8.AmountVATInBase = Math.Round(inv.Amount, 0, MidpointRounding.AwayFromZero)
        Next
        ' Writes the VATReport08 rows.
        Session.CommitChanges()

        ' The reporting limit depends on the year of DateFrom: 1,000,000 from 2015, 2,000,000
        ' before. It is compared with the VAT amount, not the base.
        Dim inVatLimit As Long
        If vatrep.DateFrom.Date.Year > 2014 Then
            inVatLimit = 1000000
        Else
            inVatLimit = 2000000
        End If
        ' This groups per document and VAT date, excluding InversState rates. A cash-basis
        ' document split by payment forms one group per payment date, so each payment is tested
        ' against the limit separately. The input and output sides are tested independently.
        Dim VATgroupedCUSTOMER2 = (From _VRDA In New XPQuery(Of VATReportDetail)(Session)
                                  Where _VRDA.VATReport.Oid = vatrep.Oid And
                                      _VRDA.VAT.InversState = False
                                  Group By PartnerType = _VRDA.PartnerType,
                                           Customers = _VRDA.Customers,
                                           DocumentNumber = _VRDA.DocumentNumber,
                                           [Date] = _VRDA.DateVAT.Date Into g = Group
                                  Select PartnerType,
                                          Customers,
                                          DocumentNumber,
                                          DateVAT = [Date],
                                          AmountVATIn = g.Sum(Function(inv) inv.AmountVATIn),
                                          AmountVATInBase = g.Sum(Function(inv) inv.AmountVATInBase),
                                          AmountVATOut = g.Sum(Function(inv) inv.AmountVATOut),
                                          AmountVATOutBase = g.Sum(Function(inv) inv.AmountVATOutBase))

        ' Reused for every limit row created in the two steps below.
        Dim VATGroup2M As VATReportGroupCustomers2M
        For Each repdet In VATgroupedCUSTOMER2
            ' The test is inclusive: exactly 1,000,000 of input VAT in a 2015 report already
            ' qualifies.
            If repdet.AmountVATIn >= inVatLimit Then
                VATGroup2M = New VATReportGroupCustomers2M(Session)
                VATGroup2M.VATReport = vatrep
                VATGroup2M.VAT2MType = eVAT2MType.eDetail
                VATGroup2M.Customers = repdet.Customers
                VATGroup2M.AmountVATIn = repdet.AmountVATIn
                VATGroup2M.AmountVATInBase = repdet.AmountVATInBase
                VATGroup2M.DocumentNumber = repdet.DocumentNumber
                VATGroup2M.PartnerType = repdet.PartnerType
                ' The limit row takes the VAT date of its group as DateExecution.
                VATGroup2M.DateExecution = repdet.DateVAT
            End If
            ' The output side is tested on its own, so one document and date can give two rows.
            If repdet.AmountVATOut >= inVatLimit Then
                VATGroup2M = New VATReportGroupCustomers2M(Session)
                VATGroup2M.VATReport = vatrep
                VATGroup2M.VAT2MType = eVAT2MType.eDetail
                VATGroup2M.Customers = repdet.Customers
                VATGroup2M.AmountVATOut = repdet.AmountVATOut
                VATGroup2M.AmountVATOutBase = repdet.AmountVATOutBase
                VATGroup2M.DocumentNumber = repdet.DocumentNumber
                VATGroup2M.PartnerType = repdet.PartnerType
                VATGroup2M.DateExecution = repdet.DateVAT
            End If
        Next
        ' The detail limit rows are written before the per-partner step reads them back by
        ' criteria.
        Session.CommitChanges()

        ' Sums of the detail limit rows of one partner and side, reset for each partner group.
        Dim AmountVATIn2M As Double = 0
        Dim AmountVATOut2M As Double = 0
        Dim AmountVATInBase2M As Double = 0
        Dim AmountVATOutBase2M As Double = 0
        ' Per-partner totals above the limit are listed too, reduced by what the detail rows
        ' already cover. Example: 1,500,000 input VAT, of which 1,200,000 is already in detail
        ' rows, leaves a cumulative row of 300,000. Only a positive remainder produces a row.
        Dim VATgroupedCUSTOMER3 = (From _VRDAX In New XPQuery(Of VATReportDetail)(Session)
                                   Where _VRDAX.VATReport.Oid = vatrep.Oid And
                                       _VRDAX.VAT.InversState = False
                                   Group By PartnerType = _VRDAX.PartnerType,
                                            Customers = _VRDAX.Customers Into g = Group
                                   Select PartnerType,
                                          Customers,
                                          AmountVATIn = g.Sum(Function(inv) inv.AmountVATIn),
                                          AmountVATInBase = g.Sum(Function(inv) inv.AmountVATInBase),
                                          AmountVATOut = g.Sum(Function(inv) inv.AmountVATOut),
                                          AmountVATOutBase = g.Sum(Function(inv) inv.AmountVATOutBase))
        Dim DvatreportNonInv As DevExpress.Xpo.XPCollection(Of VATReportGroupCustomers2M)
        ' One group per partner and side over all documents of the report, with InversState rates
        ' excluded.
        For Each repdet In VATgroupedCUSTOMER3
            ' When either side reaches the limit, both sides are checked for a remainder. Example:
            ' 1,500,000 input and 200,000 output VAT, with no output detail rows, also gives a
            ' cumulative output row of 200,000.
            If repdet.AmountVATIn >= inVatLimit Or repdet.AmountVATOut >= inVatLimit Then
                ' Existing limit rows of VAT2MType 0 for this report, partner and side.
                DvatreportNonInv = New DevExpress.Xpo.XPCollection(Of VATReportGroupCustomers2M)(Session, CriteriaOperator.Parse("VATReport.Oid=? and VAT2MType=0 and Customers=? and PartnerType=?", vatrep.Oid, repdet.Customers, repdet.PartnerType))
                AmountVATIn2M = 0
                AmountVATOut2M = 0
                AmountVATInBase2M = 0
                AmountVATOutBase2M = 0
                For Each VATRep_NON As VATReportGroupCustomers2M In DvatreportNonInv
                    AmountVATIn2M += VATRep_NON.AmountVATIn
                    AmountVATOut2M += VATRep_NON.AmountVATOut
                    AmountVATInBase2M += VATRep_NON.AmountVATInBase
                    AmountVATOutBase2M += VATRep_NON.AmountVATOutBase

                Next
                ' Only the VAT remainder is tested. The base remainder is written alongside it
                ' without a test of its own.
                If repdet.AmountVATIn - AmountVATIn2M > 0 Then
                    VATGroup2M = New VATReportGroupCustomers2M(Session)
                    VATGroup2M.AmountVATIn = repdet.AmountVATIn - AmountVATIn2M
                    VATGroup2M.AmountVATInBase = repdet.AmountVATInBase - AmountVATInBase2M
                    VATGroup2M.VATReport = vatrep
                    VATGroup2M.Customers = repdet.Customers
                    VATGroup2M.PartnerType = repdet.PartnerType
                    VATGroup2M.VAT2MType = eVAT2MType.eCummulative
                End If
                If repdet.AmountVATOut - AmountVATOut2M > 0 Then
                    VATGroup2M = New VATReportGroupCustomers2M(Session)
                    VATGroup2M.AmountVATOut = repdet.AmountVATOut - AmountVATOut2M
                    VATGroup2M.AmountVATOutBase = repdet.AmountVATOutBase - AmountVATOutBase2M
                    VATGroup2M.VATReport = vatrep
                    VATGroup2M.Customers = repdet.Customers
                    VATGroup2M.PartnerType = repdet.PartnerType
                    VATGroup2M.VAT2MType = eVAT2MType.eCummulative
                End If
            End If
        Next
        ' Writes the cumulative limit rows.
        Session.CommitChanges()



        ' Closes the progress reporting that the InitWork calls started.
        RaiseEvent FinalWork()
        ' The view is refreshed only when its refresh action is enabled, so it shows what this
        ' separate UnitOfWork committed.
        If Not Frame.GetController(Of RefreshController).RefreshAction.Enabled = False Then Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End Sub
End Class
