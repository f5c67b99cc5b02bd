' Builds XML files for the Windows Forms side of the VAT report controller from the selected
' VATReport, and either saves them, opens them in the external program named by NAVProgramPath, or
' has that program check them and lists its messages. The create action first rejects partners
' without VAT numbers. It then uses Create1465XML when the program file exists and Create65XML
' when it does not; the check action builds with Create1465XML into the temp folder. Both builders
' emit every value through UploadField, so the order of calls is the order of fields in the file.
' OnActivated and OnDeactivated pair up to attach a WaitFormClass instance to the base class's
' work events and, on the check-list view, to switch the new and clone commands off and back on.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports System.Xml
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.XtraScheduler.Win
Imports System.Text
Imports System.IO

Partial Public Class VATReportVC
    Inherits AlroNix.[Module].VATReportVC

    ''' <summary>
    ''' Fills the designer-created component container first, then passes it to RegisterActions so
    ''' the actions it holds are registered with this controller; swapping the two calls would
    ''' register from a container that is still empty.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Holds the WaitFormClass instance created on each activation. OnDeactivated detaches the
    ''' handlers through this same field, so it must still point at the instance OnActivated
    ''' attached; a different instance here would leave the original handlers attached.
    ''' </summary>
    Private _WaitFormClass As WaitFormClass

    ''' <summary>
    ''' Runs the base activation first, then, for the check-list view only, deactivates cloning and
    ''' new-object creation under an empty-string key. It then creates a fresh WaitFormClass and
    ''' attaches its three methods to the base class's DoWork, InitWork and FinalWork events, for
    ''' every view this controller activates in, so those methods run whenever the base class raises
    ''' the events.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The check-list view shows entries that the check action builds in memory from the
        ' checker's result file; with these two controllers inactive, no entries can be added or
        ' cloned there. OnDeactivated sets the same "" key back to True, which lifts this
        ' deactivation.
        If View.Id = "VATReportCheckList_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = False
        End If
        _WaitFormClass = New WaitFormClass
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    ''' <summary>
    ''' Mirrors OnActivated: it restores the two controllers for the check-list view and detaches
    ''' the three handlers. RemoveHandler with AddressOf builds new delegates, but they match the
    ''' attached ones because the target is the same _WaitFormClass instance and the methods are the
    ''' same.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "VATReportCheckList_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = True
        End If
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
#Region "65XML file"
    ''' <summary>
    ''' Handles the create action for the first selected VATReport. It collects every partner
    ''' without a VAT number into one message and throws before any file is touched. Otherwise, when
    ''' the configured program file exists, it writes the file with Create1465XML into the temp
    ''' folder and opens it in that program; when it does not, it asks for a save location and
    ''' writes with Create65XML. The two branches therefore produce different field layouts for the
    ''' same report.
    ''' </summary>
    Private Sub aVATReport_Create65XML_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aVATReport_Create65XML.Execute
        ' os is Nothing when the view's object space is not an XPObjectSpace, and both builders
        ' use it for their session queries, so this action expects an XPO-backed view.
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _VATReport As VATReport = TryCast(Me.View.SelectedObjects(0), VATReport)
        Dim SaveFileDialog1 As New Windows.Forms.SaveFileDialog
        Dim FileName As String = ""
        Dim _errorString As String = ""
        Dim _NavExePath As String = ""
        ' Validation starts with the 2M partner rows. This loop runs first and the message is
        ' still empty on its first hit, so the top line and the 2M sheet header are written
        ' together, and later partners are only appended. A partner that appears on several rows
        ' is listed once per row.
        For Each _VATReportGroupCustomers2M As VATReportGroupCustomers2M In _VATReport.VATReportGroupCustomers2M
            If String.IsNullOrEmpty(_VATReportGroupCustomers2M.Customers.VATNumber) Then
                If String.IsNullOrEmpty(_errorString) Then
                    _errorString = "Hiányzó adószám(ok)!" & vbNewLine
                    _errorString = _errorString & "2 millió ÁFA érték feletti partnerek lap:" & vbNewLine
                    _errorString = _errorString & _VATReportGroupCustomers2M.Customers.FullName & vbNewLine
                Else
                    _errorString = _errorString & _VATReportGroupCustomers2M.Customers.FullName & vbNewLine
                End If
            End If
        Next
        ' For 07 and 08 rows the sheet header is added once: together with the top line when this
        ' is the first problem found, or, when earlier problems exist, the first time Contains
        ' finds no such header yet. For example, one 2M partner and two 07 partners without
        ' numbers give the top line, the 2M header, one name, the 07 header, then two names.
        For Each _VATReport07 As VATReport07 In _VATReport.VATReport07
            If String.IsNullOrEmpty(_VATReport07.Customers.VATNumber) Then
                If String.IsNullOrEmpty(_errorString) Then
                    _errorString = "Hiányzó adószám(ok)!" & vbNewLine
                    _errorString = _errorString & "07 melléklet lap:" & vbNewLine
                    _errorString = _errorString & _VATReport07.Customers.FullName & vbNewLine
                Else
                    If Not _errorString.Contains("07 melléklet lap:") Then
                        _errorString = _errorString & "07 melléklet lap:" & vbNewLine
                        _errorString = _errorString & _VATReport07.Customers.FullName & vbNewLine
                    Else
                        _errorString = _errorString & _VATReport07.Customers.FullName & vbNewLine
                    End If
                End If
            End If
        Next
        ' Same pattern as the 07 loop, with the 08 header. All three loops append to _errorString,
        ' so their order fixes the order of the sections in the message.
        For Each _VATReport08 As VATReport08 In _VATReport.VATReport08
            If String.IsNullOrEmpty(_VATReport08.Customers.VATNumber) Then
                If String.IsNullOrEmpty(_errorString) Then
                    _errorString = "Hiányzó adószám(ok)!" & vbNewLine
                    _errorString = _errorString & "08 melléklet lap:" & vbNewLine
                    _errorString = _errorString & _VATReport08.Customers.FullName & vbNewLine
                Else
                    If Not _errorString.Contains("08 melléklet lap:") Then
                        _errorString = _errorString & "08 melléklet lap:" & vbNewLine
                        _errorString = _errorString & _VATReport08.Customers.FullName & vbNewLine
                    Else
                        _errorString = _errorString & _VATReport08.Customers.FullName & vbNewLine
                    End If
                End If
            End If
        Next
        ' Any collected problem stops the action here with the full list as the exception text, so
        ' neither builder runs and no temp or saved file is created or opened.
        If Not String.IsNullOrEmpty(_errorString) Then
            Throw New Exception(_errorString)
        End If

        ' The program path is used only when the application's options model implements
        ' IModelOptionsExtender and File.Exists finds a file at NAVProgramPath. In every other
        ' case _NavExePath stays "" and the save-dialog branch below runs.
        If TypeOf Me.Application.Model.Options Is IModelOptionsExtender Then
            If File.Exists((TryCast(Me.Application.Model.Options, IModelOptionsExtender)).NAVProgramPath) Then
                _NavExePath = (TryCast(Me.Application.Model.Options, IModelOptionsExtender)).NAVProgramPath
            Else
            End If
        Else
        End If
        ' With a program configured, the file goes to the user's temp folder as ShortName plus
        ' ".xml". GetTempPath returns a path that ends with a directory separator, so plain
        ' concatenation forms a valid file path. An existing file of that name is overwritten when
        ' the writer opens it.
        If _NavExePath <> "" Then
            FileName = String.Format("{0}{1}.xml", Path.GetTempPath(), _VATReport.ShortName)
            Create1465XML(os, FileName, _VATReport)
            ' The command line is the program path, a space, then one quoted argument holding
            ' "cmd:open.xml" and the file name. Shell is called with Wait set to False, so the
            ' action returns as soon as the program starts and does not learn whether the file
            ' opened.
            Dim commandLine As String = String.Format("{0} ""cmd:open.xml {1}""", _NavExePath, FileName)
            Shell(commandLine, AppWinStyle.NormalFocus, False)
        Else
            ' Without a program, a save dialog suggests ShortName with the xml extension.
            ' RestoreDirectory puts the process's working directory back after the dialog closes.
            SaveFileDialog1.Filter = "XML files (*.xml)|*.xml"
            SaveFileDialog1.FileName = _VATReport.ShortName
            SaveFileDialog1.DefaultExt = "xml"
            SaveFileDialog1.FilterIndex = 2
            SaveFileDialog1.RestoreDirectory = True
            ' Cancelling the dialog ends the action without writing anything. On OK, Create65XML
            ' writes the chosen file and a message box reports the file name and its full path; an
            ' exception from the builder skips the message box.
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                FileName = SaveFileDialog1.FileName
                Create65XML(os, FileName, _VATReport)
                MsgBox(String.Format("Az XML file ""{0}"" névvel a következõ helyen került elmentésre:" & vbNewLine & "{1}", Path.GetFileName(SaveFileDialog1.FileName), Path.GetFullPath(SaveFileDialog1.FileName)), MsgBoxStyle.Information, "Exportálás befejezõdött!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one field as a mezo element whose eazon attribute is the field ID and whose text is
    ''' the value. For example, ("0A0001F006A", "H") gives a mezo with eazon 0A0001F006A and text H.
    ''' Both builders write every field through this helper, so the order of their calls is the
    ''' order of fields in the file.
    ''' </summary>
    Private Sub UploadField(ByVal _XmlTextWriter As XmlTextWriter, ByVal _FieldID As String, ByVal _ValueString As String)
        _XmlTextWriter.WriteStartElement("mezo")
        _XmlTextWriter.WriteAttributeString("eazon", _FieldID)
        _XmlTextWriter.WriteString(_ValueString)
        _XmlTextWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes one "nyomtatvanyok" root holding the "65A" main form, followed by one "65M" form for
    ''' each distinct customer of VATReportGroupCustomers2M. The file at _FileName65 is created or
    ''' replaced. Exceptions are not caught here, so missing data such as a null VAT number or an
    ''' empty bank account number stops the export; the writer is closed either way.
    ''' </summary>
    Private Sub Create65XML(ByVal _ocur As XPObjectSpace, ByVal _FileName65 As String, ByVal _VATReport As VATReport)
        ' The writer is opened before the Try, so Finally can close it whatever happens later.
        ' UTF-8 is passed explicitly, and WriteStartDocument then writes the XML declaration
        ' before any element.
        Dim _XmlTextWriter As New XmlTextWriter(_FileName65, System.Text.Encoding.UTF8)
        Try
        _XmlTextWriter.WriteStartDocument()
        _XmlTextWriter.Formatting = System.Xml.Formatting.Indented
        ' The root element carries the namespace as an xmlns attribute. The root is closed last,
        ' after the main form and every per-partner form.
        _XmlTextWriter.WriteStartElement("nyomtatvanyok")
        _XmlTextWriter.WriteAttributeString("xmlns", "http://www.apeh.hu/abev/nyomtatvanyok/2005/01")
        ' The abev block is a fixed header: an error count of "0", a constant hash value and a
        ' program version string. All three are literals and are not computed from the report.
        _XmlTextWriter.WriteStartElement("abev")
        _XmlTextWriter.WriteStartElement("hibakszama")
        _XmlTextWriter.WriteString("0")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("hash")
        _XmlTextWriter.WriteString("058e24f2acc722eae72d2fc8706c0c233bf1a4aa")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("programverzio")
        _XmlTextWriter.WriteString("v.2.65.0")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()
        ' The first nyomtatvany is the main form. Its information block gives the form ID, the
        ' filer from CustomersFrom (name and VAT number) and the period, and ends with an empty
        ' megjegyzes before the mezok list opens.
        _XmlTextWriter.WriteStartElement("nyomtatvany")
        _XmlTextWriter.WriteStartElement("nyomtatvanyinformacio")
        _XmlTextWriter.WriteStartElement("nyomtatvanyazonosito")
        ' Mid takes two characters starting at position 3 of the four-digit DateFrom year, which
        ' are its last two digits, so the form ID is those digits followed by 65A. A report that
        ' spans a year end still uses the DateFrom year.
        _XmlTextWriter.WriteString(Mid(_VATReport.DateFrom.Year.ToString(), 3, 2) & "65A")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("nyomtatvanyverzio")
        _XmlTextWriter.WriteString("3.0")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("adozo")
        _XmlTextWriter.WriteStartElement("nev")
        _XmlTextWriter.WriteString(_VATReport.CustomersFrom.FullName)
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("adoszam")
        ' VAT numbers are written with every dash removed, so 12345678-1-12 becomes 12345678112.
        ' The same Replace is applied wherever the filer's number appears below.
        _XmlTextWriter.WriteString(_VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("idoszak")
        _XmlTextWriter.WriteStartElement("tol")
        ' Dates are built as the four-digit year, the two-digit month and the two-digit day with
        ' no separators. For example, month 3 and day 5 give the year followed by 0305. Every date
        ' field in both builders uses this pattern.
        _XmlTextWriter.WriteString(_VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("ig")
        _XmlTextWriter.WriteString(_VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("megjegyzes")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()
        ' The mezok element collects all fields of the main form. Sheets are not separate
        ' elements: each sheet's field IDs start with their own two-character prefix, such as 0B
        ' or 0C, and only XML comments mark where a sheet begins.
        _XmlTextWriter.WriteStartElement("mezok")
        UploadField(_XmlTextWriter, "0A0001E001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0A0001E005A", _VATReport.CustomersFrom.FullName)
        UploadField(_XmlTextWriter, "0A0001E006A", _VATReport.CustomersFrom.AdministratorName)
        UploadField(_XmlTextWriter, "0A0001E007A", _VATReport.CustomersFrom.AdministratorPhoneNumber)
        UploadField(_XmlTextWriter, "0A0001F006A", "H")
        Dim _VATReport07Pages As Long = CLng(_VATReport.VATReport07.Count / 36)
        If _VATReport.VATReport07.Count Mod 36 > 0 Then _VATReport07Pages += 1
        Dim _VATReport08Pages As Long = CLng(_VATReport.VATReport08.Count / 36)
        If _VATReport.VATReport08.Count Mod 36 > 0 Then _VATReport08Pages += 1
        ' Distinct partners of the 2M rows are collected in first-seen order by comparing Oid with
        ' each partner already in the list. The list drives both the F021A count below and the
        ' per-partner forms written after the main form, so each partner gets one form however
        ' many 2M rows it has.
        Dim _Customers2M As New ArrayList
        For Each _VATReportGroupCustomers2M As VATReportGroupCustomers2M In _VATReport.VATReportGroupCustomers2M
            If _Customers2M.Count = 0 Then
                _Customers2M.Add(_VATReportGroupCustomers2M.Customers)
            Else
                Dim _AddCustomer As Boolean = True
                For Each _Customer As Customers In _Customers2M
                    If _Customer.Oid = _VATReportGroupCustomers2M.Customers.Oid Then
                        _AddCustomer = False
                        Exit For
                    End If
                Next
                If _AddCustomer Then _Customers2M.Add(_VATReportGroupCustomers2M.Customers)
            End If
        Next
        ' The partner count is written only when at least one 2M partner exists; with none, the
        ' field is left out instead of being written as 0.
        If _Customers2M.Count > 0 Then UploadField(_XmlTextWriter, "0A0001F021A", _Customers2M.Count.ToString())
        UploadField(_XmlTextWriter, "0A0001F001A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0A0001F002A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        If _VATReport.CustomersFrom.DefaultCustomerBankAccounts IsNot Nothing Then
            ' AccountNumber is split on dashes with empty parts dropped. For example,
            ' "11111111-22222222-33333333" gives G001A "11111111" and G002A "2222222233333333". With
            ' two parts, G002A holds the second part alone. Parts after the third are
            ' not written.
            Dim _BankAccount() As String = _VATReport.CustomersFrom.DefaultCustomerBankAccounts.AccountNumber.Split(New Char() {"-"c}, StringSplitOptions.RemoveEmptyEntries)
            ' An account number without a dash splits into one part, so Math.Min gives a count of
            ' 0 and G002A is written as an empty string.
            UploadField(_XmlTextWriter, "0A0001G001A", _BankAccount(0))
            UploadField(_XmlTextWriter, "0A0001G002A", String.Join("", _BankAccount, 1, Math.Min(2, _BankAccount.Length - 1)))
            UploadField(_XmlTextWriter, "0A0001G003A", _VATReport.CustomersFrom.DefaultCustomerBankAccounts.ShortName)
        End If
        ' The city of Address1 is written next to the DateVAT date. The whole bank block above is
        ' skipped when CustomersFrom has no default account.
        UploadField(_XmlTextWriter, "0A0001I001A", _VATReport.CustomersFrom.Address1.City.ToString())
        UploadField(_XmlTextWriter, "0A0001I002A", _VATReport.DateVAT.Year.ToString() & _VATReport.DateVAT.Month.ToString("00") & _VATReport.DateVAT.Day.ToString("00"))

        ' XML comments such as "01-01 lap" only mark sheet starts for someone reading the file;
        ' the fields sit directly in mezok. Each sheet repeats the filer's VAT number, the period
        ' and the name in its B fields.
        _XmlTextWriter.WriteComment("01-01 lap")
        UploadField(_XmlTextWriter, "0B0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0B0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0B0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0B0001B005A", _VATReport.CustomersFrom.FullName)
        ' Four collections filter this report's VATReportGroup rows by the VAT's KeyValuePercent
        ' and by PartnerType. The three PartnerType 0 sets differ only in the percent (5, 18, 27).
        ' The fourth takes PartnerType 1 rows with percent 0 whose VAT has InversState set. Each
        ' collection loads from the session when its Count is first read.
        Dim _VATReportGroupOut5 As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND VAT.KeyValuePercent=5 AND PartnerType=0", _VATReport))
        Dim _VATReportGroupOut18 As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND VAT.KeyValuePercent=18 AND PartnerType=0", _VATReport))
        Dim _VATReportGroupOut27 As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND VAT.KeyValuePercent=27 AND PartnerType=0", _VATReport))
        Dim _VATReportGroupInvers As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND VAT.KeyValuePercent=0 AND PartnerType=1 AND VAT.InversState=True", _VATReport))
        ' The four Long totals are shared by all the rate blocks below. After each block the
        ' totals it used are set back to 0, so one block's sums never carry into the next.
        Dim _AmountVATOutBase As Long = 0
        Dim _AmountVATOut As Long = 0
        Dim _AmountVATInBase As Long = 0
        Dim _AmountVATIn As Long = 0
        ' Each rate block sums the base and VAT amounts of its groups, divides by 1000 and rounds
        ' half away from zero. For example, bases of 1,000,400 and 234,100 sum to 1,234,500,
        ' giving 1234.5 and a written value of 1235. An empty collection writes neither field.
        If _VATReportGroupOut5.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupOut5
                _AmountVATOut += _VATReportGroup.AmountVATOut
                _AmountVATOutBase += _VATReportGroup.AmountVATOutBase
            Next
            UploadField(_XmlTextWriter, "0B0001C0005BA", CStr(Math.Round(_AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)))
            UploadField(_XmlTextWriter, "0B0001C0005CA", CStr(Math.Round(_AmountVATOut / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATOutBase = 0
        _AmountVATOut = 0
        If _VATReportGroupOut18.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupOut18
                _AmountVATOut += _VATReportGroup.AmountVATOut
                _AmountVATOutBase += _VATReportGroup.AmountVATOutBase
            Next
            UploadField(_XmlTextWriter, "0B0001C0006BA", CStr(Math.Round(_AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)))
            UploadField(_XmlTextWriter, "0B0001C0006CA", CStr(Math.Round(_AmountVATOut / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATOutBase = 0
        _AmountVATOut = 0
        If _VATReportGroupOut27.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupOut27
                _AmountVATOut += _VATReportGroup.AmountVATOut
                _AmountVATOutBase += _VATReportGroup.AmountVATOutBase
            Next
            UploadField(_XmlTextWriter, "0B0001C0007BA", CStr(Math.Round(_AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)))
            UploadField(_XmlTextWriter, "0B0001C0007CA", CStr(Math.Round(_AmountVATOut / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATOutBase = 0
        _AmountVATOut = 0
        ' The PartnerType 1 set with InversState is summed from the In amounts but written to the
        ' C0029 fields of the 0B sheet, next to the PartnerType 0 blocks.
        If _VATReportGroupInvers.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupInvers
                _AmountVATIn += _VATReportGroup.AmountVATIn
                _AmountVATInBase += _VATReportGroup.AmountVATInBase
            Next
            UploadField(_XmlTextWriter, "0B0001C0029BA", CStr(Math.Round(_AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
            UploadField(_XmlTextWriter, "0B0001C0029CA", CStr(Math.Round(_AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATIn = 0
        _AmountVATInBase = 0

        _XmlTextWriter.WriteComment("01-02 lap")
        UploadField(_XmlTextWriter, "0C0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0C0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0C0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0C0001B005A", _VATReport.CustomersFrom.FullName)
        ' The collections here take PartnerType 1 rows whose VAT has ClaimState set. The 5, 18 and
        ' 27 sets also accept a VAT whose InversKeyValue equals 0.05, 0.18 or 0.27, so a group can
        ' match a rate block through either property. The 0 set leaves out VATs with InversState
        ' True, and the 12 set also requires the VAT ShortName 'Komp 12%'.
        Dim _VATReportGroupIn5 As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND (VAT.KeyValuePercent=5 OR VAT.InversKeyValue=0.05) AND PartnerType=1 AND VAT.ClaimState=True", _VATReport))
        Dim _VATReportGroupIn18 As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND (VAT.KeyValuePercent=18 OR VAT.InversKeyValue=0.18) AND PartnerType=1 AND VAT.ClaimState=True", _VATReport))
        Dim _VATReportGroupIn27 As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND (VAT.KeyValuePercent=27 OR VAT.InversKeyValue=0.27) AND PartnerType=1 AND VAT.ClaimState=True", _VATReport))
        Dim _VATReportGroupIn0 As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND VAT.KeyValuePercent=0 AND PartnerType=1 AND VAT.ClaimState=True and VAT.InversState<>True", _VATReport))
        Dim _VATReportGroupIn12 As New XPCollection(Of VATReportGroup)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND VAT.KeyValuePercent=12 AND PartnerType=1 AND VAT.ClaimState=True and VAT.InversState<>True and VAT.ShortName = 'Komp 12%'", _VATReport))
        ' The detail collection repeats the 12 set's criteria on VATReportDetail, so its row count
        ' can be written as C0073AA next to the group sums.
        Dim _VATReportDetailIn12 As New XPCollection(Of VATReportDetail)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND VAT.KeyValuePercent=12 AND PartnerType=1 AND VAT.ClaimState=True and VAT.InversState<>True and VAT.ShortName = 'Komp 12%'", _VATReport))
        If _VATReportGroupIn5.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupIn5
                _AmountVATIn += _VATReportGroup.AmountVATIn
                _AmountVATInBase += _VATReportGroup.AmountVATInBase
            Next
            UploadField(_XmlTextWriter, "0C0001C0064BA", CStr(Math.Round(_AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
            UploadField(_XmlTextWriter, "0C0001C0064CA", CStr(Math.Round(_AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATInBase = 0
        _AmountVATIn = 0
        If _VATReportGroupIn18.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupIn18
                _AmountVATIn += _VATReportGroup.AmountVATIn
                _AmountVATInBase += _VATReportGroup.AmountVATInBase
            Next
            UploadField(_XmlTextWriter, "0C0001C0065BA", CStr(Math.Round(_AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
            UploadField(_XmlTextWriter, "0C0001C0065CA", CStr(Math.Round(_AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATInBase = 0
        _AmountVATIn = 0
        If _VATReportGroupIn27.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupIn27
                _AmountVATIn += _VATReportGroup.AmountVATIn
                _AmountVATInBase += _VATReportGroup.AmountVATInBase
            Next
            UploadField(_XmlTextWriter, "0C0001C0066BA", CStr(Math.Round(_AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
            UploadField(_XmlTextWriter, "0C0001C0066CA", CStr(Math.Round(_AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATInBase = 0
        _AmountVATIn = 0
        ' For the 0 percent set only the base is written, as C0063BA.
        If _VATReportGroupIn0.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupIn0
                _AmountVATIn += _VATReportGroup.AmountVATIn
                _AmountVATInBase += _VATReportGroup.AmountVATInBase
            Next
            UploadField(_XmlTextWriter, "0C0001C0063BA", CStr(Math.Round(_AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATInBase = 0
        _AmountVATIn = 0
        If _VATReportGroupIn12.Count > 0 Then
            For Each _VATReportGroup As VATReportGroup In _VATReportGroupIn12
                _AmountVATIn += _VATReportGroup.AmountVATIn
                _AmountVATInBase += _VATReportGroup.AmountVATInBase
            Next
            ' The 12 percent fields go to the 0D sheet and only when at least one group matches.
            ' C0073AA counts matching detail rows, not groups: two matching groups with five
            ' matching details write 5.
            UploadField(_XmlTextWriter, "0D0001C0073AA", CStr(_VATReportDetailIn12.Count))
            UploadField(_XmlTextWriter, "0D0001C0073BA", CStr(Math.Round(_AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
            UploadField(_XmlTextWriter, "0D0001C0073CA", CStr(Math.Round(_AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)))
        End If
        _AmountVATInBase = 0
        _AmountVATIn = 0

        ' Sheets 01-03 to 01-05, 2 and 3 carry only the repeated identification fields. On sheets
        ' 2 and 3, B001A is the literal "1", and the VAT number, dates and name move one ID along,
        ' to B002A and B004A to B006A.
        _XmlTextWriter.WriteComment("01-03 lap")
        UploadField(_XmlTextWriter, "0D0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0D0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0D0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0D0001B005A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("01-04 lap")
        UploadField(_XmlTextWriter, "0E0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0E0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0E0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0E0001B005A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("01-05 lap")
        UploadField(_XmlTextWriter, "0F0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0F0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0F0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0F0001B005A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("2 lap")
        UploadField(_XmlTextWriter, "0H0001B001A", "1")
        UploadField(_XmlTextWriter, "0H0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0H0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0H0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0H0001B006A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("3 lap")
        UploadField(_XmlTextWriter, "0I0001B001A", "1")
        UploadField(_XmlTextWriter, "0I0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0I0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0I0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0I0001B006A", _VATReport.CustomersFrom.FullName)

        ' State for the paged 07 listing: _PageNumber and _Row07 are part of every field ID,
        ' _PageSum is the running total of the current page, _TotalSum the running total across
        ' all pages, and _NewPage asks for a page header before the next row. The same variables
        ' are reset and reused for the 08 listing.
        Dim _PageNumber As Long = 1
        Dim _PageSum As Long = 0
        Dim _NewPage As Boolean = True
        Dim _Row07 As Long = 1
        Dim _TotalSum As Long = 0
        If _VATReport.VATReport07.Count > 0 Then
            ' Three sort properties are added to the report's own 07 collection: partner VAT
            ' number, the date part of DateExecution and the tariff NAVCode. The loop below
            ' follows that order, and so does each row's page and row number. Sorting.Add changes
            ' the collection in place, so the sorting stays on it after the export.
            _VATReport.VATReport07.Sorting.Add(New SortProperty("Customers.VATNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))
            _VATReport.VATReport07.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
            _VATReport.VATReport07.Sorting.Add(New SortProperty("CustomsTariffs.NAVCode", DevExpress.Xpo.DB.SortingDirection.Ascending))
            For Each _VATReport07 As VATReport07 In _VATReport.VATReport07
                ' A page header is written before the first row of each page, holding the page
                ' number in B001A and the usual filer identification. _NewPage is then cleared so
                ' the header appears once per page.
                If _NewPage Then
                    _XmlTextWriter.WriteComment("7 lap/" & _PageNumber.ToString())
                    UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "B001A", _PageNumber.ToString())
                    UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                    UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                    UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                    UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "B006A", _VATReport.CustomersFrom.FullName)
                    _NewPage = False
                End If
                ' Row field IDs join the 0J prefix, the four-digit page number, C, the four-digit
                ' row number and a column letter followed by A. For example, the 5th row on page 2
                ' writes 0J0002C0005AA for the partner VAT number through 0J0002C0005FA for the
                ' amount. Weight is rounded to whole units, and the amount is AmountVATOutBase in
                ' thousands, rounded half away from zero.
                UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "AA", _VATReport07.Customers.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "BA", _VATReport07.DateExecution.Year.ToString() & _VATReport07.DateExecution.Month.ToString("00") & _VATReport07.DateExecution.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "CA", _VATReport07.CustomsTariffs.NAVDescription)
                UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "DA", _VATReport07.CustomsTariffs.NAVCode)
                UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "EA", Math.Round(_VATReport07.Weight, 0, MidpointRounding.AwayFromZero).ToString())
                UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "FA", CStr(Math.Round(_VATReport07.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)))
                ' Page and grand totals add the already rounded per-row thousands, so they match
                ' the sum of the written FA values. For example, two rows of 1,400 each write 1
                ' and total 2, whereas the raw 2,800 would round to 3.
                _PageSum += Math.Round(_VATReport07.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)
                _TotalSum += Math.Round(_VATReport07.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)
                ' After the 36th row of a page, the page total goes to row field C0037FA, the page
                ' number goes up, and _Row07 is set to 0 so the increment below starts the next
                ' page at row 1. With 40 rows, page 1 holds rows 1 to 36 and gets its total here,
                ' and page 2 holds rows 1 to 4.
                If _Row07 Mod 36 = 0 Then
                    UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "C0037FA", _PageSum.ToString())
                    _PageNumber += 1
                    _Row07 = 0
                    _PageSum = 0
                    _NewPage = True
                End If
                _Row07 += 1
            Next
            ' The last page's total is written after the loop, and the grand total then goes to
            ' two fields on the 0B and 0F sheets. All three writes happen only when there is at
            ' least one 07 row.
            UploadField(_XmlTextWriter, "0J" & _PageNumber.ToString("0000") & "C0037FA", _PageSum.ToString())
            UploadField(_XmlTextWriter, "0B0001C0004BA", _TotalSum.ToString())
            UploadField(_XmlTextWriter, "0F0001C0100BA", _TotalSum.ToString())
        End If

        _PageNumber = 1
        _PageSum = 0
        _NewPage = True
        Dim _Row08 As Long = 1
        _TotalSum = 0
        ' The 08 listing repeats the 07 paging with the 0K prefix and AmountVATInBase as the
        ' amount. Its page headers write B001A as the literal "1" on every page, where the 07
        ' listing writes the page number.
        If _VATReport.VATReport08.Count > 0 Then
            _VATReport.VATReport08.Sorting.Add(New SortProperty("Customers.VATNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))
            _VATReport.VATReport08.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
            _VATReport.VATReport08.Sorting.Add(New SortProperty("CustomsTariffs.NAVCode", DevExpress.Xpo.DB.SortingDirection.Ascending))
            For Each _VATReport08 As VATReport08 In _VATReport.VATReport08
                If _NewPage Then
                    _XmlTextWriter.WriteComment("8 lap/" & _PageNumber.ToString())
                    UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "B001A", "1")
                    UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                    UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                    UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                    UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "B006A", _VATReport.CustomersFrom.FullName)
                    _NewPage = False
                End If
                UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "AA", _VATReport08.Customers.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "BA", _VATReport08.DateExecution.Year.ToString() & _VATReport08.DateExecution.Month.ToString("00") & _VATReport08.DateExecution.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "CA", _VATReport08.CustomsTariffs.NAVDescription)
                UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "DA", _VATReport08.CustomsTariffs.NAVCode)
                UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "EA", Math.Round(_VATReport08.Weight, 0, MidpointRounding.AwayFromZero).ToString())
                UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "FA", CStr(Math.Round(_VATReport08.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
                _PageSum += Math.Round(_VATReport08.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)
                _TotalSum += Math.Round(_VATReport08.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)
                If _Row08 Mod 36 = 0 Then
                    UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "C0037FA", _PageSum.ToString())
                    _PageNumber += 1
                    _Row08 = 0
                    _PageSum = 0
                    _NewPage = True
                End If
                _Row08 += 1
            Next
            UploadField(_XmlTextWriter, "0K" & _PageNumber.ToString("0000") & "C0037FA", _PageSum.ToString())
            ' The 08 grand total goes to 0F0001C0101BA. C0101CA comes from an active VAT with
            ' ShortName 'FAD' and InversState set: the total in thousands times its
            ' InversKeyValue, rounded half away from zero. For example, a total of 123 and a key
            ' value of 0.25 give 30.75, written as 31. Without such a VAT the field is left out.
            UploadField(_XmlTextWriter, "0F0001C0101BA", _TotalSum.ToString())
            Dim _VATFAD As VAT = _ocur.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName='FAD' AND InversState=True AND Active=True"))
            If _VATFAD IsNot Nothing Then UploadField(_XmlTextWriter, "0F0001C0101CA", Math.Round(_TotalSum * _VATFAD.InversKeyValue, 0, MidpointRounding.AwayFromZero).ToString())
        End If
        ' These two calls close mezok and the main nyomtatvany, so each per-partner form below
        ' becomes its sibling under the root.
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()

        ' One 65M form follows for each distinct 2M partner, in the order the partners were first
        ' seen. Each form repeats the filer identification and period, names the partner in
        ' albizonylatazonositas, and fills its fields from that partner's 2M rows.
        If _Customers2M.Count > 0 Then
            For Each _Customers As Customers In _Customers2M
                _XmlTextWriter.WriteStartElement("nyomtatvany")
                _XmlTextWriter.WriteStartElement("nyomtatvanyinformacio")
                _XmlTextWriter.WriteStartElement("nyomtatvanyazonosito")
                _XmlTextWriter.WriteString(Mid(_VATReport.DateFrom.Year.ToString(), 3, 2) & "65M")
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("nyomtatvanyverzio")
                _XmlTextWriter.WriteString("3.0")
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("adozo")
                _XmlTextWriter.WriteStartElement("nev")
                _XmlTextWriter.WriteString(_VATReport.CustomersFrom.FullName)
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("adoszam")
                _XmlTextWriter.WriteString(_VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("albizonylatazonositas")
                _XmlTextWriter.WriteStartElement("megnevezes")
                _XmlTextWriter.WriteString(_Customers.FullName)
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("azonosito")
                ' This line has no null guard, unlike the C006A field below. The create action
                ' rejects empty partner numbers before calling this method.
                _XmlTextWriter.WriteString(_Customers.VATNumber.Replace("-", ""))
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("idoszak")
                _XmlTextWriter.WriteStartElement("tol")
                _XmlTextWriter.WriteString(_VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("ig")
                _XmlTextWriter.WriteString(_VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("megjegyzes")
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("mezok")
                UploadField(_XmlTextWriter, "0A0001C001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0A0001C005A", _VATReport.CustomersFrom.FullName)
                ' Partner VAT fields keep only the first eight characters: Remove(8, Length - 8)
                ' drops everything from position 8 on, so 12345678-1-12 becomes 12345678. The
                ' value needs at least eight characters, or Remove throws.
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then UploadField(_XmlTextWriter, "0A0001C006A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                UploadField(_XmlTextWriter, "0A0001C008A", _Customers.FullName)
                UploadField(_XmlTextWriter, "0A0001D001A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0A0001D002A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))

                ' The 01, 01-K, 02 and 02-K sheets share one layout of filer and partner
                ' identification and differ only in their two-character prefix.
                _XmlTextWriter.WriteComment("01 lap")
                UploadField(_XmlTextWriter, "0B0001B001A", "1")
                UploadField(_XmlTextWriter, "0B0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0B0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0B0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0B0001B006A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then UploadField(_XmlTextWriter, "0B0001B007A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                UploadField(_XmlTextWriter, "0B0001B009A", _Customers.FullName)

                _XmlTextWriter.WriteComment("01-K lap")
                UploadField(_XmlTextWriter, "0C0001B001A", "1")
                UploadField(_XmlTextWriter, "0C0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0C0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0C0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0C0001B006A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then UploadField(_XmlTextWriter, "0C0001B007A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                UploadField(_XmlTextWriter, "0C0001B009A", _Customers.FullName)

                _XmlTextWriter.WriteComment("02 lap")
                UploadField(_XmlTextWriter, "0D0001B001A", "1")
                UploadField(_XmlTextWriter, "0D0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0D0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0D0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0D0001B006A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then UploadField(_XmlTextWriter, "0D0001B007A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                UploadField(_XmlTextWriter, "0D0001B009A", _Customers.FullName)

                _XmlTextWriter.WriteComment("02-K lap")
                UploadField(_XmlTextWriter, "0E0001B001A", "1")
                UploadField(_XmlTextWriter, "0E0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0E0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0E0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0E0001B006A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then UploadField(_XmlTextWriter, "0E0001B007A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                UploadField(_XmlTextWriter, "0E0001B009A", _Customers.FullName)

                ' The partner's rows are queried again from the session, with the report and
                ' partner as parameters, instead of being filtered from the 2M collection already
                ' loaded. This query sets no sorting.
                Dim _VATReportGroupCustomers2MCollection As New XPCollection(Of VATReportGroupCustomers2M)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND Customers=?", _VATReport, _Customers))
                Dim _SumVATIn As Long = 0
                Dim _SumVATInBase As Long = 0
                Dim _SumBase As Long = 0
                Dim _SumVAT As Long = 0
                Dim _SumVATWithoutDocument As Long = 0
                Dim _RowNumber As Long = 1
                ' Rows with a document number become listed lines; rows without one only add to
                ' _SumVATWithoutDocument, and only when they are payables. Payable lines go to the
                ' 0D sheet with In amounts and receivable lines to the 0B sheet with Out amounts,
                ' but both use _RowNumber. For example, payable, receivable, payable rows are
                ' written as 0D row 1, 0B row 2 and 0D row 3.
                For Each _Item As VATReportGroupCustomers2M In _VATReportGroupCustomers2MCollection
                    If Not String.IsNullOrEmpty(_Item.DocumentNumber) Then
                        If _Item.PartnerType = ePartnerType.ePayabels Then
                            UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "AA", _Item.DocumentNumber)
                            UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "BA", _Item.DateExecution.Year.ToString() & _Item.DateExecution.Month.ToString("00") & _Item.DateExecution.Day.ToString("00"))
                            UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "CA", CStr(Math.Round(_Item.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
                            UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "DA", CStr(Math.Round(_Item.AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)))
                            _SumBase += Math.Round(_Item.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)
                            _SumVAT += Math.Round(_Item.AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)
                        End If
                        If _Item.PartnerType = ePartnerType.eReceivables Then
                            UploadField(_XmlTextWriter, "0B0001C" & _RowNumber.ToString("0000") & "AA", _Item.DocumentNumber)
                            UploadField(_XmlTextWriter, "0B0001C" & _RowNumber.ToString("0000") & "BA", _Item.DateExecution.Year.ToString() & _Item.DateExecution.Month.ToString("00") & _Item.DateExecution.Day.ToString("00"))
                            UploadField(_XmlTextWriter, "0B0001C" & _RowNumber.ToString("0000") & "CA", CStr(Math.Round(_Item.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)))
                            UploadField(_XmlTextWriter, "0B0001C" & _RowNumber.ToString("0000") & "DA", CStr(Math.Round(_Item.AmountVATOut / 1000, 0, MidpointRounding.AwayFromZero)))
                            _SumBase += Math.Round(_Item.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)
                            _SumVAT += Math.Round(_Item.AmountVATOut / 1000, 0, MidpointRounding.AwayFromZero)
                        End If
                        _RowNumber += 1
                    Else
                        If _Item.PartnerType = ePartnerType.ePayabels Then _SumVATWithoutDocument += Math.Round(_Item.AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)
                    End If
                    _SumVATIn += _Item.AmountVATIn
                    _SumVATInBase += _Item.AmountVATInBase
                Next
                ' The summary fields are written only when both rounded sums are positive, and
                ' _RowNumber - 1 is the number of documented rows. The line totals go to C0037 of
                ' the 0B sheet even when the lines were written to 0D.
                If _SumBase > 0 And _SumVAT > 0 Then
                    UploadField(_XmlTextWriter, "0B0001C0037CA", _SumBase.ToString())
                    UploadField(_XmlTextWriter, "0B0001C0037DA", _SumVAT.ToString())
                    UploadField(_XmlTextWriter, "0A0001E0004BA", (_RowNumber - 1).ToString())
                    UploadField(_XmlTextWriter, "0A0001E0004CA", _SumBase.ToString())
                    UploadField(_XmlTextWriter, "0A0001E0004DA", _SumVAT.ToString())
                    UploadField(_XmlTextWriter, "0A0001E0007BA", (_RowNumber - 1).ToString())
                    UploadField(_XmlTextWriter, "0A0001E0007CA", _SumBase.ToString())
                End If
                If _SumVATWithoutDocument > 0 Then UploadField(_XmlTextWriter, "0A0001E0006DA", _SumVATWithoutDocument.ToString())
                ' E0007DA is written for every partner, even one with no documented lines. It is
                ' the documented VAT plus the undocumented VAT, both already in rounded thousands,
                ' so 120 documented and 3 undocumented give 123.
                UploadField(_XmlTextWriter, "0A0001E0007DA", (_SumVAT + _SumVATWithoutDocument).ToString())
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
            Next
        End If
        ' Closes the root after the last partner form. Flush pushes buffered output to the file
        ' before Finally closes the writer.
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.Flush()
        Finally
            ' Close runs on success and on any exception, so the file is released even when the
            ' export stops part way; a partly written file is left on disk.
            _XmlTextWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same envelope as Create65XML, but with a different header hash and program
    ''' version, address fields, and page counts for the 07 and 08 sheets. Main-sheet amounts come
    ''' from the XML65A field IDs configured on each VAT. The 07 rows use the "0L" prefix and the 08
    ''' rows "0M", with their totals on the "0E" sheet. The open-in-program path and the check
    ''' action call this method.
    ''' </summary>
    Private Sub Create1465XML(ByVal _ocur As XPObjectSpace, ByVal _FileName65 As String, ByVal _VATReport As VATReport)
        ' With On Error Resume Next, any statement that throws is skipped and execution continues
        ' with the next one. This covers a missing address, an empty bank account number, a null
        ' VAT number and so on. The method then returns normally with those fields,
        ' or even closing elements, left out of the file.
        On Error Resume Next
        ' There is no Try/Finally here: the writer is closed by the last statement of the method,
        ' which On Error Resume Next still reaches after any skipped statement.
        Dim _XmlTextWriter As New XmlTextWriter(_FileName65, System.Text.Encoding.UTF8)
        _XmlTextWriter.WriteStartDocument()
        _XmlTextWriter.Formatting = System.Xml.Formatting.Indented
        _XmlTextWriter.WriteStartElement("nyomtatvanyok")
        _XmlTextWriter.WriteAttributeString("xmlns", "http://www.apeh.hu/abev/nyomtatvanyok/2005/01")
        _XmlTextWriter.WriteStartElement("abev")
        _XmlTextWriter.WriteStartElement("hibakszama")
        _XmlTextWriter.WriteString("0")
        _XmlTextWriter.WriteEndElement()
        ' The header's hash and program version literals differ from those in Create65XML; the
        ' rest of the envelope is the same.
        _XmlTextWriter.WriteStartElement("hash")
        _XmlTextWriter.WriteString("96b82602300312ce6edd8ef0c784ef4419ba4186")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("programverzio")
        _XmlTextWriter.WriteString("v.2.50.0")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("nyomtatvany")
        _XmlTextWriter.WriteStartElement("nyomtatvanyinformacio")
        _XmlTextWriter.WriteStartElement("nyomtatvanyazonosito")
        _XmlTextWriter.WriteString(Mid(_VATReport.DateFrom.Year.ToString(), 3, 2) & "65A")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("nyomtatvanyverzio")
        _XmlTextWriter.WriteString("3.0")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("adozo")
        _XmlTextWriter.WriteStartElement("nev")
        _XmlTextWriter.WriteString(_VATReport.CustomersFrom.FullName)
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("adoszam")
        _XmlTextWriter.WriteString(_VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("idoszak")
        _XmlTextWriter.WriteStartElement("tol")
        _XmlTextWriter.WriteString(_VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("ig")
        _XmlTextWriter.WriteString(_VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("megjegyzes")
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteStartElement("mezok")
        ' The filer fields of the main form here include the postal code, city and street of
        ' Address1 and PublicLandAddress1 under E011A to E014A, and the name moves to E008A.
        UploadField(_XmlTextWriter, "0A0001E001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0A0001E008A", _VATReport.CustomersFrom.FullName)
        UploadField(_XmlTextWriter, "0A0001E011A", _VATReport.CustomersFrom.Address1.ZipPostal)
        UploadField(_XmlTextWriter, "0A0001E012A", _VATReport.CustomersFrom.Address1.City)
        UploadField(_XmlTextWriter, "0A0001E013A", _VATReport.CustomersFrom.Address1.Street)
        UploadField(_XmlTextWriter, "0A0001E014A", _VATReport.CustomersFrom.PublicLandAddress1)
        ' When the customer has no Address2, the second address block repeats the postal code,
        ' city and street of Address1, while E025A takes PublicLandAddress2 in both branches.
        If _VATReport.CustomersFrom.Address2 IsNot Nothing Then
            UploadField(_XmlTextWriter, "0A0001E022A", _VATReport.CustomersFrom.Address2.ZipPostal)
            UploadField(_XmlTextWriter, "0A0001E023A", _VATReport.CustomersFrom.Address2.City)
            UploadField(_XmlTextWriter, "0A0001E024A", _VATReport.CustomersFrom.Address2.Street)
            UploadField(_XmlTextWriter, "0A0001E025A", _VATReport.CustomersFrom.PublicLandAddress2)
        Else
            UploadField(_XmlTextWriter, "0A0001E022A", _VATReport.CustomersFrom.Address1.ZipPostal)
            UploadField(_XmlTextWriter, "0A0001E023A", _VATReport.CustomersFrom.Address1.City)
            UploadField(_XmlTextWriter, "0A0001E024A", _VATReport.CustomersFrom.Address1.Street)
            UploadField(_XmlTextWriter, "0A0001E025A", _VATReport.CustomersFrom.PublicLandAddress2)
        End If
        UploadField(_XmlTextWriter, "0A0001E031A", _VATReport.CustomersFrom.AdministratorName)
        UploadField(_XmlTextWriter, "0A0001E032A", _VATReport.CustomersFrom.AdministratorPhoneNumber)
        UploadField(_XmlTextWriter, "0A0001F005A", "H")
        ' Page counts use integer division plus one for any remainder, which is a ceiling over 36
        ' rows per page: 36 rows give 1 page, 37 give 2 and 72 give 2. A count of 0 leaves the
        ' field out.
        Dim _VATReport07Pages As Long = _VATReport.VATReport07.Count \ 36
        If _VATReport.VATReport07.Count Mod 36 > 0 Then
            _VATReport07Pages += 1
        End If
        If _VATReport07Pages <> 0 Then
            UploadField(_XmlTextWriter, "0A0001F017A", _VATReport07Pages.ToString())
        End If
        Dim _VATReport08Pages As Long = _VATReport.VATReport08.Count \ 36
        If _VATReport.VATReport08.Count Mod 36 > 0 Then
            _VATReport08Pages += 1
        End If
        If _VATReport08Pages <> 0 Then
            UploadField(_XmlTextWriter, "0A0001F018A", _VATReport08Pages.ToString())
        End If
        ' Same first-seen, Oid-based removal of duplicate 2M partners as in Create65XML.
        Dim _Customers2M As New ArrayList
        For Each _VATReportGroupCustomers2M As VATReportGroupCustomers2M In _VATReport.VATReportGroupCustomers2M
            If _Customers2M.Count = 0 Then
                _Customers2M.Add(_VATReportGroupCustomers2M.Customers)
            Else
                Dim _AddCustomer As Boolean = True
                For Each _Customer As Customers In _Customers2M
                    If _Customer.Oid = _VATReportGroupCustomers2M.Customers.Oid Then
                        _AddCustomer = False
                        Exit For
                    End If
                Next
                If _AddCustomer Then
                    _Customers2M.Add(_VATReportGroupCustomers2M.Customers)
                End If
            End If
        Next
        If _Customers2M.Count > 0 Then
            UploadField(_XmlTextWriter, "0A0001F021A", _Customers2M.Count.ToString())
        End If
        UploadField(_XmlTextWriter, "0A0001F001A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0A0001F002A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        If _VATReport.CustomersFrom.DefaultCustomerBankAccounts IsNot Nothing Then
            Dim _BankAccount() As String = _VATReport.CustomersFrom.DefaultCustomerBankAccounts.AccountNumber.Split(New Char() {"-"c}, StringSplitOptions.RemoveEmptyEntries)
            UploadField(_XmlTextWriter, "0A0001G001A", _BankAccount(0))
            UploadField(_XmlTextWriter, "0A0001G002A", String.Join("", _BankAccount, 1, Math.Min(2, _BankAccount.Length - 1)))
            UploadField(_XmlTextWriter, "0A0001G003A", _VATReport.CustomersFrom.DefaultCustomerBankAccounts.ShortName)
        End If
        UploadField(_XmlTextWriter, "0A0001I001A", _VATReport.CustomersFrom.Address1.City.ToString())
        UploadField(_XmlTextWriter, "0A0001I002A", _VATReport.DateVAT.Year.ToString() & _VATReport.DateVAT.Month.ToString("00") & _VATReport.DateVAT.Day.ToString("00"))

        _XmlTextWriter.WriteComment("01-01 lap")
        UploadField(_XmlTextWriter, "0B0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0B0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0B0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0B0001B005A", _VATReport.CustomersFrom.FullName)
        ' Main-sheet amounts here come from a table. All VAT objects loaded by the session are
        ' scanned for eight optional field-ID properties, and each distinct non-empty ID gets one
        ' entry in _NAVCodes with a value of 0. Two VATs naming the same ID share that entry, so
        ' their amounts add up in one field. The For Each loops use _NAVCode as their loop
        ' variable, so each new entry sets both of its fields before it is added.
        Dim _NAVCodes As New ArrayList
        Dim _NAVCode As VATReportNAVCodes_Structure
        Dim _VATs As New XPCollection(Of VAT)(_ocur.Session)
        Dim _Found As Boolean = False
        For Each _VAT As VAT In _VATs
            ' Each of the eight blocks below does the same lookup: search the list by VATCode and
            ' add a zeroed entry only if none is found. Entry order, and so field order in the
            ' file, follows VAT order and then property order.
            If Not String.IsNullOrEmpty(_VAT.XML65AFieldIDBaseValueIn) Then
                _Found = False
                For Each _NAVCode In _NAVCodes
                    If _NAVCode.VATCode = _VAT.XML65AFieldIDBaseValueIn Then
                        _Found = True
                        Exit For
                    End If
                Next
                If Not _Found Then
                    _NAVCode.VATCode = _VAT.XML65AFieldIDBaseValueIn
                    _NAVCode.VATValue = 0
                    _NAVCodes.Add(_NAVCode)
                End If
            End If
            If Not String.IsNullOrEmpty(_VAT.XML65AFieldIDBaseValueInSum) Then
                _Found = False
                For Each _NAVCode In _NAVCodes
                    If _NAVCode.VATCode = _VAT.XML65AFieldIDBaseValueInSum Then
                        _Found = True
                        Exit For
                    End If
                Next
                If Not _Found Then
                    _NAVCode.VATCode = _VAT.XML65AFieldIDBaseValueInSum
                    _NAVCode.VATValue = 0
                    _NAVCodes.Add(_NAVCode)
                End If
            End If
            If Not String.IsNullOrEmpty(_VAT.XML65AFieldIDBaseValueOut) Then
                _Found = False
                For Each _NAVCode In _NAVCodes
                    If _NAVCode.VATCode = _VAT.XML65AFieldIDBaseValueOut Then
                        _Found = True
                        Exit For
                    End If
                Next
                If Not _Found Then
                    _NAVCode.VATCode = _VAT.XML65AFieldIDBaseValueOut
                    _NAVCode.VATValue = 0
                    _NAVCodes.Add(_NAVCode)
                End If
            End If
            If Not String.IsNullOrEmpty(_VAT.XML65AFieldIDBaseValueOutSum) Then
                _Found = False
                For Each _NAVCode In _NAVCodes
                    If _NAVCode.VATCode = _VAT.XML65AFieldIDBaseValueOutSum Then
                        _Found = True
                        Exit For
                    End If
                Next
                If Not _Found Then
                    _NAVCode.VATCode = _VAT.XML65AFieldIDBaseValueOutSum
                    _NAVCode.VATValue = 0
                    _NAVCodes.Add(_NAVCode)
                End If
            End If
            If Not String.IsNullOrEmpty(_VAT.XML65AFieldIDValueIn) Then
                _Found = False
                For Each _NAVCode In _NAVCodes
                    If _NAVCode.VATCode = _VAT.XML65AFieldIDValueIn Then
                        _Found = True
                        Exit For
                    End If
                Next
                If Not _Found Then
                    _NAVCode.VATCode = _VAT.XML65AFieldIDValueIn
                    _NAVCode.VATValue = 0
                    _NAVCodes.Add(_NAVCode)
                End If
            End If
            If Not String.IsNullOrEmpty(_VAT.XML65AFieldIDValueInSum) Then
                _Found = False
                For Each _NAVCode In _NAVCodes
                    If _NAVCode.VATCode = _VAT.XML65AFieldIDValueInSum Then
                        _Found = True
                        Exit For
                    End If
                Next
                If Not _Found Then
                    _NAVCode.VATCode = _VAT.XML65AFieldIDValueInSum
                    _NAVCode.VATValue = 0
                    _NAVCodes.Add(_NAVCode)
                End If
            End If
            If Not String.IsNullOrEmpty(_VAT.XML65AFieldIDValueOut) Then
                _Found = False
                For Each _NAVCode In _NAVCodes
                    If _NAVCode.VATCode = _VAT.XML65AFieldIDValueOut Then
                        _Found = True
                        Exit For
                    End If
                Next
                If Not _Found Then
                    _NAVCode.VATCode = _VAT.XML65AFieldIDValueOut
                    _NAVCode.VATValue = 0
                    _NAVCodes.Add(_NAVCode)
                End If
            End If
            If Not String.IsNullOrEmpty(_VAT.XML65AFieldIDValueOutSum) Then
                _Found = False
                For Each _NAVCode In _NAVCodes
                    If _NAVCode.VATCode = _VAT.XML65AFieldIDValueOutSum Then
                        _Found = True
                        Exit For
                    End If
                Next
                If Not _Found Then
                    _NAVCode.VATCode = _VAT.XML65AFieldIDValueOutSum
                    _NAVCode.VATValue = 0
                    _NAVCodes.Add(_NAVCode)
                End If
            End If
        Next
        ' Each group of this report is then matched against the list eight times, once per
        ' property; an entry gains the group's amount when its code equals the ID held on the
        ' group's VAT for that property. Base properties add the base amounts and value properties
        ' the VAT amounts, In properties the In side and Out properties the Out side. The Sum
        ' variants add the same amounts into their own IDs.
        For Each _VATReportGroup As VATReportGroup In _VATReport.VATReportGroup
            For i As Integer = 0 To _NAVCodes.Count - 1
                ' The entry is read out of the ArrayList, changed and stored back at index i.
                ' Without the store-back the added amount would be lost whenever the list hands
                ' out copies, as it does for structure elements.
                Dim _Item As VATReportNAVCodes_Structure = _NAVCodes(i)
                If _Item.VATCode = _VATReportGroup.VAT.XML65AFieldIDBaseValueIn Then
                    _Item.VATValue += _VATReportGroup.AmountVATInBase
                    _NAVCodes(i) = _Item
                End If
            Next
            For i As Integer = 0 To _NAVCodes.Count - 1
                Dim _Item As VATReportNAVCodes_Structure = _NAVCodes(i)
                If _Item.VATCode = _VATReportGroup.VAT.XML65AFieldIDBaseValueOut Then
                    _Item.VATValue += _VATReportGroup.AmountVATOutBase
                    _NAVCodes(i) = _Item
                End If
            Next
            For i As Integer = 0 To _NAVCodes.Count - 1
                Dim _Item As VATReportNAVCodes_Structure = _NAVCodes(i)
                If _Item.VATCode = _VATReportGroup.VAT.XML65AFieldIDValueIn Then
                    _Item.VATValue += _VATReportGroup.AmountVATIn
                    _NAVCodes(i) = _Item
                End If
            Next
            For i As Integer = 0 To _NAVCodes.Count - 1
                Dim _Item As VATReportNAVCodes_Structure = _NAVCodes(i)
                If _Item.VATCode = _VATReportGroup.VAT.XML65AFieldIDValueOut Then
                    _Item.VATValue += _VATReportGroup.AmountVATOut
                    _NAVCodes(i) = _Item
                End If
            Next
            ' The Sum IDs are separate from the plain ones, so a Sum ID shared by several VATs
            ' collects all of their groups. For example, bases of 1,000,000 and 500,000 under one
            ' Sum ID give 1,500,000, which is later written as 1500.
            For i As Integer = 0 To _NAVCodes.Count - 1
                Dim _Item As VATReportNAVCodes_Structure = _NAVCodes(i)
                If _Item.VATCode = _VATReportGroup.VAT.XML65AFieldIDBaseValueInSum Then
                    _Item.VATValue += _VATReportGroup.AmountVATInBase
                    _NAVCodes(i) = _Item
                End If
            Next
            For i As Integer = 0 To _NAVCodes.Count - 1
                Dim _Item As VATReportNAVCodes_Structure = _NAVCodes(i)
                If _Item.VATCode = _VATReportGroup.VAT.XML65AFieldIDBaseValueOutSum Then
                    _Item.VATValue += _VATReportGroup.AmountVATOutBase
                    _NAVCodes(i) = _Item
                End If
            Next
            For i As Integer = 0 To _NAVCodes.Count - 1
                Dim _Item As VATReportNAVCodes_Structure = _NAVCodes(i)
                If _Item.VATCode = _VATReportGroup.VAT.XML65AFieldIDValueInSum Then
                    _Item.VATValue += _VATReportGroup.AmountVATIn
                    _NAVCodes(i) = _Item
                End If
            Next
            For i As Integer = 0 To _NAVCodes.Count - 1
                Dim _Item As VATReportNAVCodes_Structure = _NAVCodes(i)
                If _Item.VATCode = _VATReportGroup.VAT.XML65AFieldIDValueOutSum Then
                    _Item.VATValue += _VATReportGroup.AmountVATOut
                    _NAVCodes(i) = _Item
                End If
            Next
        Next
        For Each _NAVCode In _NAVCodes
            ' Amounts are rounded half away from zero, as elsewhere. For example, 2500 / 1000 = 2.5
            ' becomes 3 and 3500 / 1000 = 3.5 becomes 4. Every collected field ID
            ' is written, as "0" when no group added to it.
            UploadField(_XmlTextWriter, _NAVCode.VATCode, CStr(CLng(Math.Round(_NAVCode.VATValue / 1000, 0, MidpointRounding.AwayFromZero))))
        Next

        ' The 01-02 to 01-05, 2 and 3 sheets carry only identification, as in Create65XML; the
        ' fields from the table above take the place of the per-rate blocks.
        _XmlTextWriter.WriteComment("01-02 lap")
        UploadField(_XmlTextWriter, "0C0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0C0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0C0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0C0001B005A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("01-03 lap")
        UploadField(_XmlTextWriter, "0D0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0D0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0D0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0D0001B005A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("01-04 lap")
        UploadField(_XmlTextWriter, "0E0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0E0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0E0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0E0001B005A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("01-05 lap")
        UploadField(_XmlTextWriter, "0F0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0F0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0F0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0F0001B005A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("2 lap")
        UploadField(_XmlTextWriter, "0H0001B001A", "1")
        UploadField(_XmlTextWriter, "0H0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0H0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0H0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0H0001B006A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("3 lap")
        UploadField(_XmlTextWriter, "0I0001B001A", "1")
        UploadField(_XmlTextWriter, "0I0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0I0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0I0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0I0001B006A", _VATReport.CustomersFrom.FullName)

        ' Sheets 4 and 5 are added in this layout, under the 0J and 0K prefixes that the paged
        ' listings use in Create65XML; here the listings move to 0L and 0M.
        _XmlTextWriter.WriteComment("4 lap")
        UploadField(_XmlTextWriter, "0J0001B001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0J0001B003A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0J0001B004A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0J0001B005A", _VATReport.CustomersFrom.FullName)

        _XmlTextWriter.WriteComment("5 lap")
        UploadField(_XmlTextWriter, "0K0001B001A", "1")
        UploadField(_XmlTextWriter, "0K0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
        UploadField(_XmlTextWriter, "0K0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0K0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
        UploadField(_XmlTextWriter, "0K0001B006A", _VATReport.CustomersFrom.FullName)
        ' Sheet 5 also gets the city of Address1 and a date made from the DateTo year and month
        ' with the literal day 20, so a report ending in month 4 gives the year followed by 0420.
        UploadField(_XmlTextWriter, "0K0001F001A", _VATReport.CustomersFrom.Address1.City.ToString())
        UploadField(_XmlTextWriter, "0K0001F002A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & "20")

        ' The 07 listing pages as in Create65XML, 36 rows per page with a C0037FA total per page,
        ' but under the 0L prefix. Its grand total goes to 0B0001C0004BA and 0E0001E0100BA.
        Dim _PageNumber As Long = 1
        Dim _PageSum As Long = 0
        Dim _NewPage As Boolean = True
        Dim _Row07 As Long = 1
        Dim _TotalSum As Long = 0
        If _VATReport.VATReport07.Count > 0 Then
            _VATReport.VATReport07.Sorting.Add(New SortProperty("Customers.VATNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))
            _VATReport.VATReport07.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
            _VATReport.VATReport07.Sorting.Add(New SortProperty("CustomsTariffs.NAVCode", DevExpress.Xpo.DB.SortingDirection.Ascending))
            For Each _VATReport07 As VATReport07 In _VATReport.VATReport07
                If _NewPage Then
                    _XmlTextWriter.WriteComment("7 lap/" & _PageNumber.ToString())
                    UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "B001A", _PageNumber.ToString())
                    UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                    UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                    UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                    UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "B006A", _VATReport.CustomersFrom.FullName)
                    _NewPage = False
                End If
                UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "AA", _VATReport07.Customers.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "BA", _VATReport07.DateExecution.Year.ToString() & _VATReport07.DateExecution.Month.ToString("00") & _VATReport07.DateExecution.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "CA", _VATReport07.CustomsTariffs.NAVDescription)
                UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "DA", _VATReport07.CustomsTariffs.NAVCode)
                UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "EA", Math.Round(_VATReport07.Weight, 0, MidpointRounding.AwayFromZero).ToString())
                UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "C" & _Row07.ToString("0000") & "FA", CStr(Math.Round(_VATReport07.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)))
                _PageSum += Math.Round(_VATReport07.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)
                _TotalSum += Math.Round(_VATReport07.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)
                If _Row07 Mod 36 = 0 Then
                    UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "C0037FA", _PageSum.ToString())
                    _PageNumber += 1
                    _Row07 = 0
                    _PageSum = 0
                    _NewPage = True
                End If
                _Row07 += 1
            Next
            UploadField(_XmlTextWriter, "0L" & _PageNumber.ToString("0000") & "C0037FA", _PageSum.ToString())
            UploadField(_XmlTextWriter, "0B0001C0004BA", _TotalSum.ToString())
            UploadField(_XmlTextWriter, "0E0001E0100BA", _TotalSum.ToString())
        End If

        _PageNumber = 1
        _PageSum = 0
        _NewPage = True
        Dim _Row08 As Long = 1
        _TotalSum = 0
        ' The 08 listing uses the 0M prefix, and its grand total and the FAD-derived value go to
        ' the E0101 fields of the 0E sheet.
        If _VATReport.VATReport08.Count > 0 Then
            _VATReport.VATReport08.Sorting.Add(New SortProperty("Customers.VATNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))
            _VATReport.VATReport08.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
            _VATReport.VATReport08.Sorting.Add(New SortProperty("CustomsTariffs.NAVCode", DevExpress.Xpo.DB.SortingDirection.Ascending))
            For Each _VATReport08 As VATReport08 In _VATReport.VATReport08
                If _NewPage Then
                    _XmlTextWriter.WriteComment("8 lap/" & _PageNumber.ToString())
                    UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "B001A", "1")
                    UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                    UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                    UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                    UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "B006A", _VATReport.CustomersFrom.FullName)
                    _NewPage = False
                End If
                UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "AA", _VATReport08.Customers.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "BA", _VATReport08.DateExecution.Year.ToString() & _VATReport08.DateExecution.Month.ToString("00") & _VATReport08.DateExecution.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "CA", _VATReport08.CustomsTariffs.NAVDescription)
                UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "DA", _VATReport08.CustomsTariffs.NAVCode)
                UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "EA", Math.Round(_VATReport08.Weight, 0, MidpointRounding.AwayFromZero).ToString())
                UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "C" & _Row08.ToString("0000") & "FA", CStr(Math.Round(_VATReport08.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
                _PageSum += Math.Round(_VATReport08.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)
                _TotalSum += Math.Round(_VATReport08.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)
                If _Row08 Mod 36 = 0 Then
                    UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "C0037FA", _PageSum.ToString())
                    _PageNumber += 1
                    _Row08 = 0
                    _PageSum = 0
                    _NewPage = True
                End If
                _Row08 += 1
            Next
            UploadField(_XmlTextWriter, "0M" & _PageNumber.ToString("0000") & "C0037FA", _PageSum.ToString())
            UploadField(_XmlTextWriter, "0E0001E0101BA", _TotalSum.ToString())
            Dim _VATFAD As VAT = _ocur.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName='FAD' AND InversState=True AND Active=True"))
            If _VATFAD IsNot Nothing Then
                UploadField(_XmlTextWriter, "0E0001E0101CA", Math.Round(_TotalSum * _VATFAD.InversKeyValue, 0, MidpointRounding.AwayFromZero).ToString())
            End If
        End If
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.WriteEndElement()

        If _Customers2M.Count > 0 Then
            For Each _Customers As Customers In _Customers2M
                _XmlTextWriter.WriteStartElement("nyomtatvany")
                _XmlTextWriter.WriteStartElement("nyomtatvanyinformacio")
                _XmlTextWriter.WriteStartElement("nyomtatvanyazonosito")
                _XmlTextWriter.WriteString(Mid(_VATReport.DateFrom.Year.ToString(), 3, 2) & "65M")
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("nyomtatvanyverzio")
                _XmlTextWriter.WriteString("3.0")
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("adozo")
                _XmlTextWriter.WriteStartElement("nev")
                _XmlTextWriter.WriteString(_VATReport.CustomersFrom.FullName)
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("adoszam")
                _XmlTextWriter.WriteString(_VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("albizonylatazonositas")
                _XmlTextWriter.WriteStartElement("megnevezes")
                _XmlTextWriter.WriteString(_Customers.FullName)
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("azonosito")
                ' Under On Error Resume Next, a partner without a VAT number skips only this
                ' WriteString, leaving an empty azonosito element, and the export goes on. The
                ' check action reaches this builder without the VAT-number validation that the
                ' create action runs.
                _XmlTextWriter.WriteString(_Customers.VATNumber.Replace("-", ""))
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("idoszak")
                _XmlTextWriter.WriteStartElement("tol")
                _XmlTextWriter.WriteString(_VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("ig")
                _XmlTextWriter.WriteString(_VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("megjegyzes")
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteStartElement("mezok")
                ' Partner identification here uses IDs one lower than in Create65XML: the filer
                ' name is C004A, the partner VAT number C005A and the partner name C007A.
                UploadField(_XmlTextWriter, "0A0001C001A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0A0001C004A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then
                    UploadField(_XmlTextWriter, "0A0001C005A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                End If
                UploadField(_XmlTextWriter, "0A0001C007A", _Customers.FullName)
                UploadField(_XmlTextWriter, "0A0001D001A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0A0001D002A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))

                _XmlTextWriter.WriteComment("01 lap")
                UploadField(_XmlTextWriter, "0B0001B001A", "1")
                UploadField(_XmlTextWriter, "0B0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0B0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0B0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0B0001B006A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then
                    UploadField(_XmlTextWriter, "0B0001B007A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                End If
                UploadField(_XmlTextWriter, "0B0001B009A", _Customers.FullName)

                _XmlTextWriter.WriteComment("01-K lap")
                UploadField(_XmlTextWriter, "0C0001B001A", "1")
                UploadField(_XmlTextWriter, "0C0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0C0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0C0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0C0001B006A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then
                    UploadField(_XmlTextWriter, "0C0001B007A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                End If
                UploadField(_XmlTextWriter, "0C0001B009A", _Customers.FullName)

                _XmlTextWriter.WriteComment("02 lap")
                UploadField(_XmlTextWriter, "0D0001B001A", "1")
                UploadField(_XmlTextWriter, "0D0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0D0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0D0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0D0001B006A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then
                    UploadField(_XmlTextWriter, "0D0001B007A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                End If
                UploadField(_XmlTextWriter, "0D0001B009A", _Customers.FullName)

                _XmlTextWriter.WriteComment("02-K lap")
                UploadField(_XmlTextWriter, "0E0001B001A", "1")
                UploadField(_XmlTextWriter, "0E0001B002A", _VATReport.CustomersFrom.VATNumber.Replace("-", ""))
                UploadField(_XmlTextWriter, "0E0001B004A", _VATReport.DateFrom.Year.ToString() & _VATReport.DateFrom.Month.ToString("00") & _VATReport.DateFrom.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0E0001B005A", _VATReport.DateTo.Year.ToString() & _VATReport.DateTo.Month.ToString("00") & _VATReport.DateTo.Day.ToString("00"))
                UploadField(_XmlTextWriter, "0E0001B006A", _VATReport.CustomersFrom.FullName)
                If Not String.IsNullOrEmpty(_Customers.VATNumber) Then
                    UploadField(_XmlTextWriter, "0E0001B007A", _Customers.VATNumber.Remove(8, _Customers.VATNumber.Length - 8))
                End If
                UploadField(_XmlTextWriter, "0E0001B009A", _Customers.FullName)

                Dim _VATReportGroupCustomers2MCollection As New XPCollection(Of VATReportGroupCustomers2M)(_ocur.Session, CriteriaOperator.Parse("VATReport=? AND Customers=?", _VATReport, _Customers))
                Dim _SumVATIn As Long = 0
                Dim _SumVATInBase As Long = 0
                Dim _SumBase As Long = 0
                Dim _SumVAT As Long = 0
                Dim _SumVATWithoutDocument As Long = 0
                Dim _RowNumber As Long = 1
                ' Every documented row becomes a line on the 0D sheet whatever its type; the type
                ' only decides whether the In or the Out amounts fill columns C and D and feed the
                ' sums. Rows without a document number add their rounded VAT to
                ' _SumVATWithoutDocument for payables and receivables alike, where Create65XML
                ' counts payables only.
                For Each _Item As VATReportGroupCustomers2M In _VATReportGroupCustomers2MCollection
                    If Not String.IsNullOrEmpty(_Item.DocumentNumber) Then
                        UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "AA", _Item.DocumentNumber)
                        UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "BA", _Item.DateExecution.Year.ToString() & _Item.DateExecution.Month.ToString("00") & _Item.DateExecution.Day.ToString("00"))
                        If _Item.PartnerType = ePartnerType.ePayabels Then
                            UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "CA", CStr(Math.Round(_Item.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)))
                            UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "DA", CStr(Math.Round(_Item.AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)))
                            _SumBase += Math.Round(_Item.AmountVATInBase / 1000, 0, MidpointRounding.AwayFromZero)
                            _SumVAT += Math.Round(_Item.AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)
                        End If
                        If _Item.PartnerType = ePartnerType.eReceivables Then
                            UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "CA", CStr(Math.Round(_Item.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)))
                            UploadField(_XmlTextWriter, "0D0001C" & _RowNumber.ToString("0000") & "DA", CStr(Math.Round(_Item.AmountVATOut / 1000, 0, MidpointRounding.AwayFromZero)))
                            _SumBase += Math.Round(_Item.AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)
                            _SumVAT += Math.Round(_Item.AmountVATOut / 1000, 0, MidpointRounding.AwayFromZero)
                        End If
                        _RowNumber += 1
                    Else
                        If _Item.PartnerType = ePartnerType.ePayabels Then
                            _SumVATWithoutDocument += Math.Round(_Item.AmountVATIn / 1000, 0, MidpointRounding.AwayFromZero)
                        End If
                        If _Item.PartnerType = ePartnerType.eReceivables Then
                            _SumVATWithoutDocument += Math.Round(_Item.AmountVATOut / 1000, 0, MidpointRounding.AwayFromZero)
                        End If
                    End If
                    _SumVATIn += _Item.AmountVATIn
                    _SumVATInBase += _Item.AmountVATInBase
                Next
                ' The summary fields match those of Create65XML, except that the line totals go to
                ' C0037CA and C0037DA of the 0D sheet, where the lines are.
                If _SumBase > 0 And _SumVAT > 0 Then
                    UploadField(_XmlTextWriter, "0D0001C0037CA", _SumBase.ToString())
                    UploadField(_XmlTextWriter, "0D0001C0037DA", _SumVAT.ToString())
                    UploadField(_XmlTextWriter, "0A0001E0004BA", (_RowNumber - 1).ToString())
                    UploadField(_XmlTextWriter, "0A0001E0004CA", _SumBase.ToString())
                    UploadField(_XmlTextWriter, "0A0001E0004DA", _SumVAT.ToString())
                    UploadField(_XmlTextWriter, "0A0001E0007BA", (_RowNumber - 1).ToString())
                    UploadField(_XmlTextWriter, "0A0001E0007CA", _SumBase.ToString())
                End If
                If _SumVATWithoutDocument > 0 Then
                    UploadField(_XmlTextWriter, "0A0001E0006DA", _SumVATWithoutDocument.ToString())
                End If
                UploadField(_XmlTextWriter, "0A0001E0007DA", (_SumVAT + _SumVATWithoutDocument).ToString())
                _XmlTextWriter.WriteEndElement()
                _XmlTextWriter.WriteEndElement()
            Next
        End If
        _XmlTextWriter.WriteEndElement()
        _XmlTextWriter.Flush()
        _XmlTextWriter.Close()
    End Sub
#End Region
    ''' <summary>
    ''' Handles the check action. When the configured program file exists, it rebuilds the report
    ''' file with Create1465XML in the temp folder, runs the program hidden in silent check mode and
    ''' waits for it. It then turns lines of the program's text result into VATReportCheckList
    ''' objects and shows them in a modal list. Without a program file the action does nothing and
    ''' shows no message.
    ''' </summary>
    Private Sub aVATReport_Check65XML_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aVATReport_Check65XML.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _VATReport As VATReport = TryCast(Me.View.SelectedObjects(0), VATReport)
        Dim _NAVPath As String = ""
        '#65
        If TypeOf Me.Application.Model.Options Is IModelOptionsExtender AndAlso File.Exists((TryCast(Me.Application.Model.Options, IModelOptionsExtender)).NAVProgramPath) Then
            _NAVPath = (TryCast(Me.Application.Model.Options, IModelOptionsExtender)).NAVProgramPath
        End If
        If _NAVPath <> "" Then
            Dim myProcess As Process
            ' Both files are named after ShortName in the temp folder, the result with a .txt
            ' extension. The XML name matches the one used by the create action's open branch, so
            ' a check overwrites that file.
            Dim _xmlFileName As String = System.IO.Path.GetTempPath() & _VATReport.ShortName & ".xml"
            Dim _resultFileName As String = System.IO.Path.GetTempPath() & _VATReport.ShortName & ".txt"
            ' Old files are deleted first, so a result file left by an earlier run cannot pass for
            ' this run's output when its existence is tested after the program exits.
            If File.Exists(_xmlFileName) Then File.Delete(_xmlFileName)
            If File.Exists(_resultFileName) Then File.Delete(_resultFileName)

            ' The check builds the file with Create1465XML, the same routine the open path of the
            ' create action uses, so the file that is checked is the file opened in the form program.
            Create1465XML(os, _xmlFileName, _VATReport)

            ' The arguments form one quoted string: "cmd:check.xml.silent", a space, then the XML
            ' path and the result path separated by a semicolon. The program's window is started
            ' hidden.
            myProcess = New Process()
            With myProcess.StartInfo
                .FileName = _NAVPath
                .Arguments = " """ & "cmd:check.xml.silent " & _xmlFileName & ";" & _resultFileName & """"
                .WindowStyle = ProcessWindowStyle.Hidden
            End With
            ' WaitForExit blocks the calling thread until the program ends, so the result file is
            ' complete before it is read. The exit code is not read; only the presence of the
            ' result file decides whether anything is shown.
            myProcess.Start()
            myProcess.WaitForExit()
            If File.Exists(_resultFileName) Then
                ' A new object space from the application holds the check entries, separate from
                ' the view's space given to the builder. The entries are created in its session
                ' and added to a CollectionSource, and this method never commits them.
                Dim _XPObjOS As XPObjectSpace = Application.CreateObjectSpace
                Dim _VATReportCheckListCollectionSource As New CollectionSource(_XPObjOS, GetType(VATReportCheckList))
                ' The result file is read with the system's default code page, line by line, until
                ' ReadLine returns Nothing.
                Dim myfile As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(_resultFileName, System.Text.Encoding.Default)
                Dim line As String
                Do
                    line = myfile.ReadLine()
                    If Not line Is Nothing Then
                        Dim tempAscii() As Byte = System.Text.Encoding.Default.GetBytes(line)
                        line = System.Text.Encoding.Default.GetString(tempAscii)
                        ' A line containing "Hiba : " becomes an error entry; otherwise a line
                        ' containing "Figyelmeztetések:" becomes a warning entry, and all other
                        ' lines are ignored. A line with both markers counts as an error because
                        ' that test comes first, and the whole line becomes the Description.
                        If line.Contains("Hiba : ") Or line.Contains("Figyelmeztetések:") Then
                            Dim _VATReportCheckList As New VATReportCheckList(_XPObjOS.Session)
                            With _VATReportCheckList
                                .Description = line
                                If line.Contains("Hiba : ") Then
                                    .VATReportCheckListType = eVATReportCheckListType.eError
                                Else
                                    .VATReportCheckListType = eVATReportCheckListType.eWarning
                                End If
                            End With
                            _VATReportCheckListCollectionSource.Add(_VATReportCheckList)
                        End If
                    End If
                Loop Until line Is Nothing
                myfile.Close()

                Dim _ShowViewParameters As New ShowViewParameters
                Dim _ShowViewSource As New ShowViewSource(Frame, Nothing)

                ' The list view is built over the in-memory entries and shown in a separate modal
                ' window. Its ID is the one that OnActivated and OnDeactivated test, so when this
                ' controller is active in that view, new and clone commands are switched off
                ' there.
                _ShowViewParameters.CreatedView = Me.Application.CreateListView("VATReportCheckList_ListView", _VATReportCheckListCollectionSource, True)
                _ShowViewParameters.NewWindowTarget = NewWindowTarget.Separate
                _ShowViewParameters.TargetWindow = DevExpress.ExpressApp.TargetWindow.NewModalWindow
                Application.ShowViewStrategy.ShowView(_ShowViewParameters, _ShowViewSource)
            End If
        End If
    End Sub
End Class
