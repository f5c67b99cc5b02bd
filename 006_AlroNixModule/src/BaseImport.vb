Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo

''' <summary>
''' Imports one document at a time from the predecessor's SQL Server databases (sql_Cassa) into
''' ledger documents of the given unit of work. The callers (SQLImportsVC, XLSImportsVC in the
''' Windows module) select the documents and hand over their key, the unit of work, the own
''' company and the connection string; each function opens its own connection, because the
''' caller's connection is busy with its reader. A document imported again is found by own
''' company, document type and document number and rebuilt (its rows are replaced).
''' Tables and columns the callers' own SQL names: FKBizonylatok (ID, ED), Folyó_Bizonylatok
''' (ID, TD), Cassa_Sum (Cassa, Date, LinkNumber, TömbSorszám), Cassa (Cassa, Comment, Deviza,
''' KöltségID), Költségek (ID, Számlaszám), Számlaössz (ID, Bizonylatszám, TD), Számla
''' (Bizonylatszám), Ügyféltörzs (Ügyfélszám). The other source columns (the constants below) are
''' named by no file and are assumed; a missing one stops the import with its name.
''' </summary>
Public Module BaseImport

    ' Assumed source columns (no file names them).
    Private Const FK_RowsTable As String = "FKTételek"
    Private Const FK_RowsKey As String = "BizonylatID"
    Private Const FO_RowsTable As String = "Folyó_Tételek"
    Private Const FO_RowsKey As String = "BizonylatID"
    Private Const col_DocumentNumber As String = "Bizonylatszám"
    Private Const col_CustomerNumber As String = "Ügyfélszám"
    Private Const col_Currency As String = "Deviza"
    Private Const col_Debit As String = "KöltségIDTartozik"
    Private Const col_Credit As String = "KöltségIDKövetel"
    Private Const col_CostID As String = "KöltségID"
    Private Const col_AmountHUF As String = "Összeg"
    Private Const col_AmountDEV As String = "DevizaÖsszeg"
    Private Const col_Note As String = "Megjegyzés"

#Region "Functions the callers use"
    ''' <summary>
    ''' A general voucher (FKBizonylatok by ID, executed on ED) as a GLMixed; each row of its rows
    ''' table books its amount from the debit to the credit account.
    ''' </summary>
    Public Sub Import_GLMixed(ByVal p_ID As Long, ByVal p_uow As UnitOfWork, ByVal p_CustomersFrom As CustomersFrom, ByVal p_ConnStr As String)
        Dim _cf As CustomersFrom = OwnCompany(p_uow, p_CustomersFrom)
        Dim _h As DataTable = ReadTable(p_ConnStr, "select * from FKBizonylatok where ID=@ID", "@ID", p_ID)
        If _h.Rows.Count = 0 Then Exit Sub
        Dim _hr As DataRow = _h.Rows(0)
        Dim _gl As GLMixed = CType(PrepareHeader(p_uow, GetType(GLMixed), _cf, eGLDocumentType.eGLMixed, p_ID.ToString), GLMixed)
        _gl.DateExecution = CDate(_hr("ED"))
        _gl.DateCreated = _gl.DateExecution
        _gl.CurrencyRate = 1
        Dim _rows As DataTable = ReadTable(p_ConnStr, String.Format("select * from {0} where {1}=@ID", FK_RowsTable, FK_RowsKey), "@ID", p_ID)
        For Each _r As DataRow In _rows.Rows
            Dim _year As Long = _gl.DateExecution.Year
            Dim _row As New GLRows(p_uow)
            _row.AddGLRows(_gl, Account(p_uow, p_ConnStr, Need(_r, col_Debit), _year), Account(p_uow, p_ConnStr, Need(_r, col_Credit), _year),
                           Num(Opt(_r, col_AmountDEV)), Num(Need(_r, col_AmountHUF)), Nothing, Customer(p_uow, Opt(_r, col_CustomerNumber)),
                           _gl.DateExecution, Nothing, Txt(Opt(_r, col_Note)), Nothing, Nothing, Nothing, Nothing, Nothing, "",
                           eGLRowsTypeVAT.eNettoRow, Guid.NewGuid)
        Next
        _gl.IsEditable = False
        _gl.Save()
    End Sub

    ''' <summary>
    ''' An invoice-like current document (Folyó_Bizonylatok by ID, executed on TD) as a GLAccounts
    ''' of its partner; its rows are booked from the partner's receivable account to each row's
    ''' cost account, and the gross totals are rebuilt.
    ''' </summary>
    Public Sub Import_GLAccounts(ByVal p_ID As Long, ByVal p_uow As UnitOfWork, ByVal p_CustomersFrom As CustomersFrom, ByVal p_ConnStr As String)
        Dim _h As DataTable = ReadTable(p_ConnStr, "select * from Folyó_Bizonylatok where ID=@ID", "@ID", p_ID)
        If _h.Rows.Count = 0 Then Exit Sub
        Dim _rows As DataTable = ReadTable(p_ConnStr, String.Format("select * from {0} where {1}=@ID", FO_RowsTable, FO_RowsKey), "@ID", p_ID)
        AccountsDocument(p_uow, OwnCompany(p_uow, p_CustomersFrom), p_ConnStr, _h.Rows(0), "TD", _rows)
    End Sub

    ''' <summary>
    ''' The cash-desk entries of one cassa with one link number (Cassa_Sum rows) as a GLCassa of
    ''' the given liquid asset.
    ''' </summary>
    Public Sub Import_GLCassa(ByVal p_Cassa As Object, ByVal p_LiquidAssets As LiquidAssets, ByVal p_LinkNumber As String, ByVal p_uow As UnitOfWork, ByVal p_CustomersFrom As CustomersFrom, ByVal p_ConnStr As String)
        Dim _rows As DataTable = ReadTable(p_ConnStr, "select * from Cassa_Sum where Cassa=@Cassa and LinkNumber=@LinkNumber order by Date", "@Cassa", p_Cassa, "@LinkNumber", p_LinkNumber)
        If _rows.Rows.Count = 0 Then Exit Sub
        Dim _gl As GLCassa = CType(PrepareHeader(p_uow, GetType(GLCassa), OwnCompany(p_uow, p_CustomersFrom), eGLDocumentType.eGLCassa, DocumentNumberOf(_rows, p_LinkNumber)), GLCassa)
        _gl.LiquidAssets_Cassa = p_LiquidAssets
        Dim _In As Boolean = CashRows(p_uow, p_ConnStr, _gl, p_LiquidAssets, _rows)
        _gl.CashMoveType = If(_In, eCashMoveType.eIn, eCashMoveType.eOut)
        _gl.RecalculateTotal(_gl, Nothing, False)
        _gl.Save()
    End Sub

    ''' <summary>
    ''' The bank entries of one cassa on one day (p_Date as yyyy/mm/dd, Cassa_Sum rows) as a GLBank
    ''' of the given liquid asset.
    ''' </summary>
    Public Sub Import_GLBank(ByVal p_Cassa As Object, ByVal p_LiquidAssets As LiquidAssets, ByVal p_Date As String, ByVal p_uow As UnitOfWork, ByVal p_CustomersFrom As CustomersFrom, ByVal p_ConnStr As String)
        Dim _rows As DataTable = ReadTable(p_ConnStr, "select * from Cassa_Sum where Cassa=@Cassa and convert(varchar(10),Date,111)=@Date order by Date", "@Cassa", p_Cassa, "@Date", p_Date)
        If _rows.Rows.Count = 0 Then Exit Sub
        Dim _gl As GLBank = CType(PrepareHeader(p_uow, GetType(GLBank), OwnCompany(p_uow, p_CustomersFrom), eGLDocumentType.eGLBank, DocumentNumberOf(_rows, p_Date)), GLBank)
        _gl.LiquidAssets_Main = p_LiquidAssets
        CashRows(p_uow, p_ConnStr, _gl, p_LiquidAssets, _rows)
        _gl.RecalculateTotal()
        _gl.Save()
    End Sub

    ''' <summary>
    ''' The entries of one cassa with one link number (Cassa_Sum rows) as a GLCompensation of the
    ''' given liquid asset.
    ''' </summary>
    Public Sub Import_GLCompensation(ByVal p_Cassa As Object, ByVal p_LiquidAssets As LiquidAssets, ByVal p_LinkNumber As String, ByVal p_uow As UnitOfWork, ByVal p_CustomersFrom As CustomersFrom, ByVal p_ConnStr As String)
        Dim _rows As DataTable = ReadTable(p_ConnStr, "select * from Cassa_Sum where Cassa=@Cassa and LinkNumber=@LinkNumber order by Date", "@Cassa", p_Cassa, "@LinkNumber", p_LinkNumber)
        If _rows.Rows.Count = 0 Then Exit Sub
        Dim _gl As GLCompensation = CType(PrepareHeader(p_uow, GetType(GLCompensation), OwnCompany(p_uow, p_CustomersFrom), eGLDocumentType.eGLCompensation, DocumentNumberOf(_rows, p_LinkNumber)), GLCompensation)
        _gl.LiquidAssets_Main = p_LiquidAssets
        CashRows(p_uow, p_ConnStr, _gl, p_LiquidAssets, _rows)
        _gl.RecalculateTotal()
        _gl.Save()
    End Sub

    ''' <summary>
    ''' An invoice (Számlaössz by Bizonylatszám, executed on TD, rows from Számla) as a GLAccounts.
    ''' </summary>
    Public Sub Import_FN(ByVal p_uow As UnitOfWork, ByVal p_DocumentNumber As String, ByVal p_CustomersFrom As CustomersFrom, ByVal p_ConnStr As String)
        Dim _h As DataTable = ReadTable(p_ConnStr, "select * from Számlaössz where Bizonylatszám=@Bizonylatszam", "@Bizonylatszam", p_DocumentNumber)
        Invoice(p_uow, p_CustomersFrom, p_ConnStr, _h)
    End Sub

    ''' <summary>
    ''' An invoice (Számlaössz by ID) as a GLAccounts, like Import_FN.
    ''' </summary>
    Public Sub Import_FN_1(ByVal p_ID As Long, ByVal p_uow As UnitOfWork, ByVal p_CustomersFrom As CustomersFrom, ByVal p_ConnStr As String)
        Dim _h As DataTable = ReadTable(p_ConnStr, "select * from Számlaössz where ID=@ID", "@ID", p_ID)
        Invoice(p_uow, p_CustomersFrom, p_ConnStr, _h)
    End Sub
#End Region

#Region "Building the documents"
    Private Sub Invoice(ByVal p_uow As UnitOfWork, ByVal p_CustomersFrom As CustomersFrom, ByVal p_ConnStr As String, ByVal p_Header As DataTable)
        If p_Header.Rows.Count = 0 Then Exit Sub
        Dim _rows As DataTable = ReadTable(p_ConnStr, "select * from Számla where Bizonylatszám=@Bizonylatszam", "@Bizonylatszam", p_Header.Rows(0)("Bizonylatszám"))
        AccountsDocument(p_uow, OwnCompany(p_uow, p_CustomersFrom), p_ConnStr, p_Header.Rows(0), "TD", _rows)
    End Sub

    ''' <summary>
    ''' A partner document: header (number, partner, currency, execution date from p_DateColumn)
    ''' and one row per source row, booked from the partner's receivable account (eOut) to the
    ''' row's cost account.
    ''' </summary>
    Private Sub AccountsDocument(ByVal p_uow As UnitOfWork, ByVal p_cf As CustomersFrom, ByVal p_ConnStr As String, ByVal p_hr As DataRow, ByVal p_DateColumn As String, ByVal p_Rows As DataTable)
        Dim _Number As String = Txt(Need(p_hr, col_DocumentNumber)).Trim
        Dim _gl As GLAccounts = CType(PrepareHeader(p_uow, GetType(GLAccounts), p_cf, eGLDocumentType.eGLAccount, _Number), GLAccounts)
        _gl.Customers = Customer(p_uow, Need(p_hr, col_CustomerNumber))
        _gl.CurrencyName = Currency(p_uow, Opt(p_hr, col_Currency))
        _gl.DateExecution = CDate(p_hr(p_DateColumn))
        _gl.DateCreated = _gl.DateExecution
        _gl.DatePayment = _gl.DateExecution
        _gl.ConnectInfo = _Number
        _gl.PartnerType = ePartnerType.eReceivables
        Dim _year As Long = _gl.DateExecution.Year
        Dim _Partner As ChartOfAccounts = Nothing
        If _gl.Customers IsNot Nothing AndAlso _gl.Customers.CustomersGLParameters IsNot Nothing Then
            _Partner = _gl.Customers.CustomersGLParameters.GetChartOfAccounts(_year, eVATMode.eOut)
        End If
        For Each _r As DataRow In p_Rows.Rows
            Dim _row As New GLRows(p_uow)
            _row.AddGLRows(_gl, _Partner, Account(p_uow, p_ConnStr, Need(_r, col_CostID), _year), Num(Opt(_r, col_AmountDEV)), Num(Need(_r, col_AmountHUF)),
                           Nothing, _gl.Customers, _gl.DateExecution, Nothing, Txt(Opt(_r, col_Note)), Nothing, Nothing, Nothing, Nothing, Nothing,
                           _Number, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.eReceivables)
            _row.PartnerType = ePartnerType.eReceivables
            _row.DebitAmountHUF = _row.AmountHUF
            _row.DebitAmountDEV = _row.AmountDEV
        Next
        SetRate(_gl)
        _gl.IsEditable = False
        _gl.RecalculateTotal(False)
        _gl.Save()
    End Sub

    ''' <summary>
    ''' One row per Cassa_Sum row. A positive amount comes in: the liquid asset's account is
    ''' debited and the row's cost account (or the partner's account) credited; a negative amount
    ''' goes out the other way. Returns True when the document's total comes in.
    ''' </summary>
    Private Function CashRows(ByVal p_uow As UnitOfWork, ByVal p_ConnStr As String, ByVal p_gl As GLHeader, ByVal p_la As LiquidAssets, ByVal p_Rows As DataTable) As Boolean
        Dim _Total As Double = 0
        p_gl.DateExecution = CDate(p_Rows.Rows(0)("Date"))
        p_gl.DateCreated = p_gl.DateExecution
        If p_la IsNot Nothing AndAlso p_la.CurrencyName IsNot Nothing Then p_gl.CurrencyName = p_la.CurrencyName
        Dim _year As Long = p_gl.DateExecution.Year
        Dim _Cash As ChartOfAccounts = If(p_la Is Nothing, Nothing, p_la.GetChartOfAccounts(_year, 0))
        For Each _r As DataRow In p_Rows.Rows
            Dim _HUF As Double = Num(Need(_r, col_AmountHUF))
            Dim _DEV As Double = Num(Opt(_r, col_AmountDEV))
            Dim _Partner As Customers = Customer(p_uow, Opt(_r, col_CustomerNumber))
            Dim _Counter As ChartOfAccounts = Account(p_uow, p_ConnStr, Opt(_r, col_CostID), _year)
            Dim _ct As eCashType = eCashType.eNormal
            Dim _pt As ePartnerType = ePartnerType.eNotSet
            If _Counter Is Nothing AndAlso _Partner IsNot Nothing AndAlso _Partner.CustomersGLParameters IsNot Nothing Then
                _Counter = _Partner.CustomersGLParameters.GetChartOfAccounts(_year, eVATMode.eOut)
                _ct = eCashType.ePartner
                _pt = ePartnerType.eReceivables
            End If
            Dim _row As New GLRows(p_uow)
            If _HUF >= 0 Then
                ' As the cash-desk controller books an inflow: In and Credit amounts.
                _row.InAmountHUF = _HUF
                _row.InAmountDEV = Math.Abs(_DEV)
                _row.CreditAmountHUF = _HUF
                _row.CreditAmountDEV = Math.Abs(_DEV)
                _row.AddGLRows(p_gl, _Cash, _Counter, Math.Abs(_DEV), _HUF, p_la, _Partner, p_gl.DateExecution, Nothing, Txt(Opt(_r, col_Note)), Nothing, Nothing, Nothing, Nothing, Nothing,
                               Txt(_r("LinkNumber")).Trim, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, If(_ct = eCashType.ePartner, eTransactionType.ePartnerCredit, eTransactionType.eNormalCredit), _ct, _pt)
            Else
                _row.OutAmountHUF = -_HUF
                _row.OutAmountDEV = Math.Abs(_DEV)
                _row.DebitAmountHUF = -_HUF
                _row.DebitAmountDEV = Math.Abs(_DEV)
                _row.AddGLRows(p_gl, _Counter, _Cash, Math.Abs(_DEV), -_HUF, p_la, _Partner, p_gl.DateExecution, Nothing, Txt(Opt(_r, col_Note)), Nothing, Nothing, Nothing, Nothing, Nothing,
                               Txt(_r("LinkNumber")).Trim, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, If(_ct = eCashType.ePartner, eTransactionType.ePartnerDebit, eTransactionType.eNormalDebit), _ct, _pt)
            End If
            _Total += _HUF
        Next
        SetRate(p_gl)
        p_gl.IsEditable = False
        Return _Total >= 0
    End Function

    ''' <summary>
    ''' A foreign-currency document's rate from its rows: HUF total over currency total, rounded
    ''' to 4 places (the source rows carry both amounts). HUF documents keep rate 1.
    ''' </summary>
    Private Sub SetRate(ByVal p_gl As GLHeader)
        Dim _HUF As Double = 0
        Dim _DEV As Double = 0
        For Each _r As GLRows In p_gl.GLRows
            _HUF += _r.AmountHUF
            _DEV += _r.AmountDEV
        Next
        If p_gl.CurrencyName IsNot Nothing AndAlso p_gl.CurrencyName.ShortName <> "HUF" AndAlso _DEV <> 0 Then
            p_gl.CurrencyRate = Math.Round(Math.Abs(_HUF / _DEV), 4, MidpointRounding.AwayFromZero)
        Else
            p_gl.CurrencyRate = 1
        End If
    End Sub

    ''' <summary>
    ''' The document of this type, company and number in the unit of work (also uncommitted ones),
    ''' with its rows deleted; or a new one.
    ''' </summary>
    Private Function PrepareHeader(ByVal p_uow As UnitOfWork, ByVal p_Type As Type, ByVal p_cf As CustomersFrom, ByVal p_DocType As eGLDocumentType, ByVal p_Number As String) As GLHeader
        Dim _gl As GLHeader = CType(p_uow.FindObject(PersistentCriteriaEvaluationBehavior.InTransaction, p_Type, CriteriaOperator.Parse("CustomersFrom=? and GLDocumentType=? and DocumentNumber=?", p_cf, p_DocType, p_Number)), GLHeader)
        If _gl Is Nothing Then
            _gl = CType(Activator.CreateInstance(p_Type, p_uow), GLHeader)
        Else
            p_uow.Delete(_gl.GLRows)
        End If
        _gl.CustomersFrom = p_cf
        _gl.GLDocumentType = p_DocType
        _gl.DocumentNumber = p_Number
        _gl.IsStorno = False
        Return _gl
    End Function

    ''' <summary>The cash document's number: its TömbSorszám, else the link number or day.</summary>
    Private Function DocumentNumberOf(ByVal p_Rows As DataTable, ByVal p_Default As String) As String
        For Each _r As DataRow In p_Rows.Rows
            If Txt(_r("TömbSorszám")).Trim <> "" Then Return Txt(_r("TömbSorszám")).Trim
        Next
        Return p_Default
    End Function
#End Region

#Region "Lookups"
    Private Function OwnCompany(ByVal p_uow As UnitOfWork, ByVal p_cf As CustomersFrom) As CustomersFrom
        If p_cf Is Nothing Then Return Nothing
        Return p_uow.GetObjectByKey(Of CustomersFrom)(p_cf.Oid)
    End Function

    ''' <summary>The year's account whose number is the Számlaszám of Költségek row p_CostID.</summary>
    Private Function Account(ByVal p_uow As UnitOfWork, ByVal p_ConnStr As String, ByVal p_CostID As Object, ByVal p_Year As Long) As ChartOfAccounts
        If p_CostID Is Nothing Then Return Nothing
        Dim _t As DataTable = ReadTable(p_ConnStr, "select Számlaszám from Költségek where ID=@ID", "@ID", p_CostID)
        If _t.Rows.Count = 0 OrElse IsDBNull(_t.Rows(0)(0)) Then Return Nothing
        Return p_uow.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", _t.Rows(0)(0).ToString, p_Year))
    End Function

    Private Function Customer(ByVal p_uow As UnitOfWork, ByVal p_Number As Object) As Customers
        If p_Number Is Nothing Then Return Nothing
        Return p_uow.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber=?", p_Number.ToString.Trim))
    End Function

    Private Function Currency(ByVal p_uow As UnitOfWork, ByVal p_ShortName As Object) As CurrencyName
        Dim _Name As String = If(p_ShortName Is Nothing, "HUF", p_ShortName.ToString.Trim)
        If _Name = "" Then _Name = "HUF"
        Return p_uow.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", _Name))
    End Function
#End Region

#Region "Reading the source"
    ''' <summary>Runs p_Sql on its own connection; p_Params are name, value pairs.</summary>
    Private Function ReadTable(ByVal p_ConnStr As String, ByVal p_Sql As String, ByVal ParamArray p_Params() As Object) As DataTable
        Dim _t As New DataTable
        Using _c As New SqlConnection(p_ConnStr)
            Using _cmd As New SqlCommand(p_Sql, _c)
                _cmd.CommandTimeout = 60
                For i As Integer = 0 To p_Params.Length - 2 Step 2
                    _cmd.Parameters.AddWithValue(CStr(p_Params(i)), If(p_Params(i + 1), DBNull.Value))
                Next
                _c.Open()
                Using _r As SqlDataReader = _cmd.ExecuteReader()
                    _t.Load(_r)
                End Using
            End Using
        End Using
        Return _t
    End Function

    ''' <summary>The column's value (Nothing for NULL); the import stops when the column is missing.</summary>
    Private Function Need(ByVal p_Row As DataRow, ByVal p_Column As String) As Object
        If Not p_Row.Table.Columns.Contains(p_Column) Then
            Throw New InvalidOperationException(String.Format("BaseImport: the source table has no column {0}.", p_Column))
        End If
        Return If(IsDBNull(p_Row(p_Column)), Nothing, p_Row(p_Column))
    End Function

    ''' <summary>The column's value, or Nothing when the column is NULL or missing.</summary>
    Private Function Opt(ByVal p_Row As DataRow, ByVal p_Column As String) As Object
        If Not p_Row.Table.Columns.Contains(p_Column) OrElse IsDBNull(p_Row(p_Column)) Then Return Nothing
        Return p_Row(p_Column)
    End Function

    Private Function Num(ByVal p_Value As Object) As Double
        If p_Value Is Nothing Then Return 0
        Return Convert.ToDouble(p_Value)
    End Function

    Private Function Txt(ByVal p_Value As Object) As String
        If p_Value Is Nothing OrElse IsDBNull(p_Value) Then Return ""
        Return p_Value.ToString
    End Function
#End Region
End Module
