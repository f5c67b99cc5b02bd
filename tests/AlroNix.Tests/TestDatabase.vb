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
            ' the program's sign-in requests leave their responses open: each logon holds its connections until they are collected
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
End Module

''' <summary>Closes the modal dialogs (message boxes) the program shows while a test runs, keeping their texts, so the test goes on and can tell.</summary>
Public Class DialogCloser
    Private ReadOnly timer As Threading.Timer
    Private ReadOnly closed As New HashSet(Of System.Windows.Forms.Form)
    Public ReadOnly Messages As New List(Of String)

    Public Sub New()
        timer = New Threading.Timer(AddressOf CloseDialogs, Nothing, 300, 300)
    End Sub

    Private Sub CloseDialogs(ByVal state As Object)
        SyncLock closed
            For Each form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.Modal AndAlso Not closed.Contains(f)).ToList()
                ' Mono's message box keeps its text in a field of its form.
                Dim text = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Messages.Add(If(text?.GetValue(form)?.ToString(), form.Text))
                closed.Add(form)
                form.BeginInvoke(New Action(AddressOf form.Close))
            Next
        End SyncLock
    End Sub
End Class
