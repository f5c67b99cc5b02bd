Imports DevExpress.ExpressApp.Xpo

' The test classes share one database, the program's statics and the sign-in stand-in: they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The test database alronix_test (test.sh starts MariaDB and creates it), brought up to the
''' program's modules once per run through the application that Program.Main creates, and the
''' sign-in stand-in answering for company ALRONIX_TEST on 127.0.0.1:8095.
''' </summary>
Public Module TestDatabase
    Public Const ConnectionString As String = "XpoProvider=MySql;Server=127.0.0.1;User ID=root;Password=;Database=alronix_test"
    Private _Updated As Boolean
    Private _SignInStarted As Boolean
    Private _Dialogs As DialogCloser

    ''' <summary>The message boxes the program shows while the tests run, closed with their texts kept.</summary>
    Public ReadOnly Property Dialogs As DialogCloser
        Get
            SyncLock GetType(DialogCloser)
                If _Dialogs Is Nothing Then _Dialogs = New DialogCloser()
                Return _Dialogs
            End SyncLock
        End Get
    End Property

    ''' <summary>A set-up application of the program on the updated test database.</summary>
    Public Function UpdatedApplication() As AlroNixWindowsFormsApplication
        Dialogs.Messages.TrimExcess() ' from the first test on, the message boxes are closed
        Dim app As AlroNixWindowsFormsApplication = AlroNixWindowsFormsApplication.CreateApplication()
        app.ConnectionString = ConnectionString
        app.Setup()
        SyncLock GetType(TestDatabase)
            If Not _Updated Then
                Dim updater As New DatabaseUpdater(app)
                If Not updater.IsUpToDate() Then updater.Update()
                _Updated = True
            End If
        End SyncLock
        Return app
    End Function

    ''' <summary>Starts the sign-in stand-in and sends this process's web requests through it, as the program's .config does.</summary>
    Public Sub UseSignInService()
        SyncLock GetType(TestDatabase)
            If _SignInStarted Then Return
            Dim file As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "companies.json")
            Dim t As New Threading.Thread(Sub() SignInService.Program.Main({file}))
            t.IsBackground = True
            t.Start()
            WaitForPort(8095)
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:8095")
            ' each logon leaves the program's sign-in responses unclosed, holding their connections
            Net.ServicePointManager.DefaultConnectionLimit = 1024
            _SignInStarted = True
        End SyncLock
    End Sub

    ''' <summary>Waits (up to a minute) until a server listens on the port of this machine.</summary>
    Public Sub WaitForPort(ByVal port As Integer)
        For i As Integer = 1 To 600
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                End Using
                Return
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Function NewObjectSpace(ByVal app As DevExpress.ExpressApp.XafApplication) As XPObjectSpace
        Return CType(app.CreateObjectSpace(), XPObjectSpace)
    End Function
    ''' <summary>
    ''' The program's application on the test database, logged on as SysAdmin of company ALRONIX_TEST through the sign-in stand-in,
    ''' or as the named user (password "pw") with the user's own model in the database, the store Program.Main gives the program.
    ''' </summary>
    Public Function LoggedOnApplication(Optional ByVal userName As String = Nothing) As AlroNixWindowsFormsApplication
        UpdatedApplication().Dispose()
        UseSignInService()
        Dim app = AlroNixWindowsFormsApplication.CreateApplication()
        If userName IsNot Nothing Then AddHandler app.CreateCustomUserModelDifferenceStore, Sub(s, e) e.Store = New AlroNix.Module.Win.UserStore(app)
        app.Setup()
        app.Logon(New ChangeLogon With {.UserName = If(userName, "SysAdmin"), .Password = If(userName Is Nothing, "SysAdmin", "pw"), .Company = "ALRONIX_TEST"})
        Return app
    End Function

    ''' <summary>Opens the popup of the action in a popup window with its dialog's OK and Cancel, as the program does, lets the user fill it, and presses OK.</summary>
    Public Function AcceptPopup(Of T As Controller)(ByVal app As XafApplication, ByVal window As Frame, ByVal id As String, Optional ByVal fill As Action(Of DevExpress.ExpressApp.View) = Nothing) As Boolean
        Dim action = CType(window.GetController(Of T)().Actions(id), DevExpress.ExpressApp.Actions.PopupWindowShowAction)
        Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
        Dim popup = app.CreateWindow(TemplateContext.PopupWindow, {dialog}, False)
        popup.SetView(action.GetPopupWindowParams().View)
        If fill IsNot Nothing Then fill(popup.View)
        Return action.Accept(popup, dialog)
    End Function

    ''' <summary>A window of the application showing the view, with the modules' controllers.</summary>
    Public Function Show(ByVal app As XafApplication, ByVal view As DevExpress.ExpressApp.View) As Window
        Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
        window.SetView(view)
        Return window
    End Function

    ''' <summary>Shows the view in the window and runs the simple action of the controller on it, as its button does.</summary>
    Public Sub Run(Of T As Controller)(ByVal window As Window, ByVal view As DevExpress.ExpressApp.View, ByVal id As String)
        If window.View IsNot view Then window.SetView(view)
        CType(window.GetController(Of T)().Actions(id), DevExpress.ExpressApp.Actions.SimpleAction).DoExecute()
    End Sub

    ''' <summary>The criteria of the reports the window's actions ask to preview; the previews are not shown.</summary>
    Public Function Previews(ByVal window As Window) As List(Of String)
        Dim asked As New List(Of String)
        AddHandler window.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().CustomShowPreview, Sub(s, e)
                                                                                                                      asked.Add(e.Criteria.ToString())
                                                                                                                      e.Handled = True
                                                                                                                  End Sub
        Return asked
    End Function

    ''' <summary>Shows the list view's grid in a form and hands its rows' table and the screen point on its first cell to the step.</summary>
    Public Sub OnFirstRow(ByVal app As XafApplication, ByVal list As DevExpress.ExpressApp.ListView, ByVal stepTaken As Action(Of System.Windows.Forms.DataGridView, Drawing.Point))
        Using form As New System.Windows.Forms.Form With {.Width = 800, .Height = 400}
            Dim control = CType(DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)), System.Windows.Forms.Control)
            control.Dock = System.Windows.Forms.DockStyle.Fill
            form.Controls.Add(control)
            form.Show()
            System.Windows.Forms.Application.DoEvents()
            Dim grid = CType(CType(list.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).Grid, System.Windows.Forms.Control)
            Dim table = grid.Controls.OfType(Of System.Windows.Forms.DataGridView)().Single()
            Dim cell = table.GetCellDisplayRectangle(0, 0, False)
            stepTaken(table, table.PointToScreen(New Drawing.Point(cell.X + 2, cell.Y + 2)))
        End Using
    End Sub

    Public Function Generator(ByVal os As XPObjectSpace, ByVal name As String) As NumberGenerator
        Dim g = os.CreateObject(Of NumberGenerator)()
        g.ShortName = name
        g.SerialNumberDigit = 4
        Return g
    End Function

    ''' <summary>The customer's invoice item of 100 EUR booked at 390 and a finalized bank document of the EUR bank receiving the 100 EUR at 400 for it.</summary>
    Public Function PaidAtAnotherRate(ByVal os As XPObjectSpace, ByVal bank As LiquidAssets, ByVal customer As Customers, ByVal receivable As ChartOfAccounts) As GLBank
        Dim item = os.CreateObject(Of PCIDetail)()
        item.CustomersFrom = bank.CustomerFrom
        item.Customers = customer
        item.PartnerType = ePartnerType.eReceivables
        item.ConnectInfo = "INV-" & bank.ShortName
        item.MainType = "01-Account"
        item.CurrencyName = bank.CurrencyName
        item.AmountDEV_Account = 100
        item.AmountHUF_Account = 39000
        Dim document = os.CreateObject(Of GLBank)()
        document.CustomersFrom = bank.CustomerFrom
        document.LiquidAssets_Main = bank
        document.CurrencyName = bank.CurrencyName
        document.DocumentNumber = "K-" & bank.ShortName
        document.DateExecution = Today
        document.IsEditable = False
        Dim row = os.CreateObject(Of GLRows)()
        row.InAmountDEV = 100
        row.InAmountHUF = 40000
        row.AddGLRows(document, bank.ChartOfAccounts, receivable, 100, 40000, bank, customer, Today, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, item.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid(), eTransactionType.ePartnerCredit, eCashType.ePartner, ePartnerType.eReceivables)
        Return document
    End Function

    Public Function Account(ByVal os As XPObjectSpace, ByVal number As String) As ChartOfAccounts
        Dim a = os.CreateObject(Of ChartOfAccounts)()
        a.AccountYear = Today.Year
        a.AccountNumber = number
        Return a
    End Function

    Public Function FreeStock(ByVal app As XafApplication, ByVal storage As Storage, ByVal product As Products) As Double
        Using check = NewObjectSpace(app)
            Return check.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage.Oid=? and Products.Oid=?", storage.Oid, product.Oid)).QTTFree
        End Using
    End Function
End Module

''' <summary>Closes the modal dialogs (message boxes) the program shows while a test runs, keeping their texts, so the test goes on and can tell.</summary>
Public Class DialogCloser
    Private ReadOnly timer As Threading.Timer
    Private ReadOnly closed As New HashSet(Of System.Windows.Forms.Form)
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>While set, an open-file dialog gets this file typed into its file name box and its Open pressed.</summary>
    Public OpenFile As String

    ''' <summary>Runs a step that opens a file dialog, answering it with the file as the user picks it.</summary>
    Public Sub PickingFile(ByVal file As String, ByVal run As Action)
        ' The open dialog starts in the user's desktop folder, which Mono's dialog wants to exist.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        OpenFile = file
        Try
            run()
        Finally
            OpenFile = Nothing
        End Try
    End Sub

    Public Sub New()
        timer = New Threading.Timer(AddressOf CloseDialogs, Nothing, 300, 300)
    End Sub

    Private Shared Function Controls(ByVal parent As System.Windows.Forms.Control) As IEnumerable(Of System.Windows.Forms.Control)
        Return parent.Controls.Cast(Of System.Windows.Forms.Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    Private Sub CloseDialogs(ByVal state As Object)
        SyncLock closed
            For Each form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.Modal AndAlso Not closed.Contains(f)).ToList()
                ' Mono's message box keeps its text in a field of its form.
                Dim text = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                closed.Add(form)
                Dim open = Controls(form).OfType(Of System.Windows.Forms.Button)().FirstOrDefault(Function(c) c.Text = "Open")
                Dim name = Controls(form).OfType(Of System.Windows.Forms.ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(System.Windows.Forms.ComboBox) AndAlso c.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown)
                If OpenFile IsNot Nothing AndAlso open IsNot Nothing AndAlso name IsNot Nothing Then
                    Dim file = OpenFile
                    form.BeginInvoke(New Action(Sub()
                                                    name.Text = file
                                                    open.PerformClick()
                                                End Sub))
                    Continue For
                End If
                Messages.Add(If(text?.GetValue(form)?.ToString(), form.Text))
                form.BeginInvoke(New Action(AddressOf form.Close))
            Next
        End SyncLock
    End Sub
End Class
