' Configures and runs the Windows Forms client: the constructor wires in the framework modules,
' security and authentication, and the logon overrides then set up each session. OnLoggingOn
' stores the chosen company in GeneralFunction.GLOBAL_Company first, because GetSISSecurity and
' SISGetInfoSSL both build their request from it. Those two calls fetch an encoded payload from a
' remote web handler, turn it into the connection string and the server/database info, and publish
' the results into GeneralFunction globals. After logon, and again at logoff, the current user's
' locks are released through LockingModule; after logon SISPushInfoSSL also reports the user to a
' remote handler.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Design
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports AlroNix.Module
Imports AlroNix.Module.Win
Imports DevExpress.ExpressApp.Win
Imports System.Net
Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports System.Text

''' <summary>
''' The application object and its IApplicationFactory implementation, so other code can obtain a
''' fresh instance without knowing this type.
''' </summary>
Public Class AlroNixWindowsFormsApplication
  Inherits DevExpress.ExpressApp.Win.WinApplication
  Implements IApplicationFactory
  Friend WithEvents SystemModule1 As DevExpress.ExpressApp.SystemModule.SystemModule
  Private components As System.ComponentModel.IContainer
  Private module1 As DevExpress.ExpressApp.SystemModule.SystemModule
  Private module2 As DevExpress.ExpressApp.Win.SystemModule.SystemWindowsFormsModule
  Private module3 As AlroNix.Module.AlroNixModule
  Private module4 As AlroNix.Module.Win.AlroNixWindowsFormsModule
  Private module5 As DevExpress.ExpressApp.Validation.ValidationModule
  Private module6 As DevExpress.ExpressApp.Objects.BusinessClassLibraryCustomizationModule
  Private module7 As DevExpress.ExpressApp.Validation.Win.ValidationWindowsFormsModule
  Private securityModule1 As DevExpress.ExpressApp.Security.SecurityModule
  Private sqlConnection1 As System.Data.SqlClient.SqlConnection

  ''' <summary>
  ''' Runs the extra steps only when the logon object has no user name yet. The base call fills the
  ''' standard fields, and the ChangeLogon fields are then read from string storage keys. The casts
  ''' require a ChangeLogon object and SettingsStorageOnString storage. A failed cast or missing key
  ''' ends the Try silently, so every field after the failing one keeps its previous value.
  ''' </summary>
  Protected Overrides Sub ReadLastLogonParametersCore(ByVal storage As SettingsStorage, ByVal logonObject As Object)
    If TypeOf logonObject Is AuthenticationStandardLogonParameters Then
      Dim authenticationStandardLogon As AuthenticationStandardLogonParameters = CType(logonObject, AuthenticationStandardLogonParameters)
      If String.IsNullOrEmpty(authenticationStandardLogon.UserName) Then
        MyBase.ReadLastLogonParametersCore(storage, logonObject)
        Try
          CType(logonObject, ChangeLogon).DBConnection = CType(storage, SettingsStorageOnString).Values("\DBConnection")
          CType(logonObject, ChangeLogon).SQLServer = CType(storage, SettingsStorageOnString).Values("\SQLServer")
          CType(logonObject, ChangeLogon).Company = CType(storage, SettingsStorageOnString).Values("\Company")
          ' Maps the stored text to the enum, e.g. "PostgreSQL" gives eSQLType.PostgreSQL. Any
          ' other text, including an absent value, leaves SQLType unchanged.
          Select Case CType(storage, SettingsStorageOnString).Values("\SQLType")
            Case "MSSQL"
              CType(logonObject, ChangeLogon).SQLType = eSQLType.MSSQL
            Case "PostgreSQL"
              CType(logonObject, ChangeLogon).SQLType = eSQLType.PostgreSQL
            Case "MySQL"
              CType(logonObject, ChangeLogon).SQLType = eSQLType.MySQL
            Case Else
          End Select
        Catch
        End Try
      End If
    End If
  End Sub

  Protected Overrides Sub OnLoggingOn(ByVal args As DevExpress.ExpressApp.LogonEventArgs)
    MyBase.OnLoggingOn(args)

    ' The logon parameters must be ChangeLogon, which AuthenticationStandard1 is configured to
    ' create; the next line reads Company from them without a null check.
    Dim ChangeLogonParam As ChangeLogon = TryCast(args.LogonParameters, ChangeLogon)

    GeneralFunction.GLOBAL_Company = ChangeLogonParam.Company

    ' The connection string comes only from the remote handler. Any exception in GetSISSecurity
    ' propagates out of this method and stops the logon.
    MyBase.ConnectionString = GetSISSecurity()

    ' Must run before the caption is built below, because it sets GLOBAL_Company_Info. It swallows
    ' its own errors, so on failure the caption shows whatever that global already held.
    SISGetInfoSSL()

    ' Reads the module assembly's version from the startup folder by its file metadata, without
    ' loading the assembly into the process.
    Dim an As AssemblyName = AssemblyName.GetAssemblyName(System.Windows.Forms.Application.StartupPath & "\AlroNix.Module.dll")
    GeneralFunction.GLOBAL_MainModuleVersion = an.Version.ToString()

    GeneralFunction.GLOBAL_ConnectionString = MyBase.ConnectionString
    GeneralFunction.GLOBAL_WINFormCaption = String.Format("AlroNix Framework version: {0} [{1}]", System.Windows.Forms.Application.ProductVersion, an.Version.ToString())
    GeneralFunction.GLOBAL_WINFormCaption &= String.Format(", ({0})", GeneralFunction.GLOBAL_Company_Info)

    ' The trailing backslash lets callers append a file name directly.
    GeneralFunction.GLOBAL_ApplicationStartupPath = System.Windows.Forms.Application.StartupPath & "\"
  End Sub

  ''' <summary>
  ''' While WinChangeDatabaseHelper.SkipLogonDialog is set, reports True without running the base
  ''' failure handling; otherwise the base decides.
  ''' </summary>
  Protected Overrides Function OnLogonFailed(ByVal logonParameters As Object, ByVal e As System.Exception) As Boolean
    If WinChangeDatabaseHelper.SkipLogonDialog Then
      Return True
    End If
    Return MyBase.OnLogonFailed(logonParameters, e)
  End Function

  Public Shared Function CreateApplication() As AlroNixWindowsFormsApplication
    Return New AlroNixWindowsFormsApplication()
  End Function

  ''' <summary>
  ''' Satisfies IApplicationFactory by delegating to the shared CreateApplication, so each call
  ''' yields a new, fully initialized instance.
  ''' </summary>
  Private Function CreateNewApplication() As WinApplication Implements IApplicationFactory.CreateApplication
    Return Me.CreateApplication
  End Function

  Protected Overrides Function GetModelAssemblyFilePath() As String
    Return Nothing
  End Function

  ''' <summary>
  ''' Sends a GET request whose id is the company name, upper-cased and URL-escaped, so "acme" is
  ''' sent as ACME. The whole response body is read as text, Base64-decoded to UTF-8, and then
  ''' AES-decrypted with a fixed key and IV. The result is returned as the connection string. Errors
  ''' are rethrown to OnLoggingOn.
  ''' </summary>
  Private Function GetSISSecurity() As String
    Dim sconn As String = ""

    Try
      Dim v As String = "http://service.example/Chat/SecuritySSL.ashx?id=" & Uri.EscapeDataString(UCase(GeneralFunction.GLOBAL_Company))
      Dim request As HttpWebRequest = TryCast(WebRequest.Create(v), HttpWebRequest)
      Using response As HttpWebResponse = TryCast(request.GetResponse(), HttpWebResponse)
        Using reader As StreamReader = New StreamReader(response.GetResponseStream())
          sconn = reader.ReadToEnd()
        End Using
      End Using
      ' Base64 is the outer layer and AES the inner one, so the decode must come before the
      ' decrypt. SISPushInfoSSL applies the same layers in reverse when sending.
      sconn = Encoding.UTF8.GetString(Convert.FromBase64String(sconn))
      Dim encrypkey As String = "<ENCRYPTION_KEY>"
      Dim encriv As String = "<ENCRYPTION_IV>"
      sconn = EncryptDecrypt.AESDecrypt(sconn, encrypkey, encriv)
    Catch ex As Exception
      Throw
    End Try

    Return sconn
  End Function

  ''' <summary>
  ''' Uses the same request and decoding steps as GetSISSecurity, then deserializes the plain text
  ''' as JSON into GetInfoClass. A failure at any step (network, Base64, decryption or JSON) is
  ''' swallowed, leaving GLOBAL_Company_Info and GLOBAL_SQLType as they were.
  ''' </summary>
  Private Sub SISGetInfoSSL()
    Dim sconn As String = ""
    Dim ci As New GetInfoClass()

    Try
      Dim v As String = "http://service.example/Chat/GetInfoSSL.ashx?id=" & Uri.EscapeDataString(UCase(GeneralFunction.GLOBAL_Company))
      Dim request As HttpWebRequest = TryCast(WebRequest.Create(v), HttpWebRequest)
      Using response As HttpWebResponse = TryCast(request.GetResponse(), HttpWebResponse)
        Using reader As StreamReader = New StreamReader(response.GetResponseStream())
          sconn = reader.ReadToEnd()
        End Using
      End Using
      sconn = Encoding.UTF8.GetString(Convert.FromBase64String(sconn))
      Dim encrypkey As String = "<ENCRYPTION_KEY>"
      Dim encriv As String = "<ENCRYPTION_IV>"
      sconn = EncryptDecrypt.AESDecrypt(sconn, encrypkey, encriv)
      ci = JsonConvert.DeserializeObject(Of GetInfoClass)(sconn)

      ' Example: SQLServer "S1" and SQLDatabase "D1" give "Server: S1, Database: D1", which
      ' OnLoggingOn appends to the window caption.
      GeneralFunction.GLOBAL_Company_Info = (String.Format("Server: {0}, Database: {1}", ci.SQLServer, ci.SQLDatabase))
      GeneralFunction.GLOBAL_SQLType = ci.SQLType
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' The container is disposed only on explicit disposal; the base class handles the rest in both
  ''' cases.
  ''' </summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso (components IsNot Nothing) Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private Sub InitializeComponent()
    Me.module1 = New DevExpress.ExpressApp.SystemModule.SystemModule
    Me.module2 = New DevExpress.ExpressApp.Win.SystemModule.SystemWindowsFormsModule()
    Me.module3 = New AlroNix.Module.AlroNixModule()
    Me.module4 = New AlroNix.Module.Win.AlroNixWindowsFormsModule()
    Me.module5 = New DevExpress.ExpressApp.Validation.ValidationModule()
    Me.module6 = New DevExpress.ExpressApp.Objects.BusinessClassLibraryCustomizationModule()
    Me.module7 = New DevExpress.ExpressApp.Validation.Win.ValidationWindowsFormsModule()
    Me.securityModule1 = New DevExpress.ExpressApp.Security.SecurityModule()
    Me.sqlConnection1 = New System.Data.SqlClient.SqlConnection()
    Me.CloneObjectModule1 = New DevExpress.ExpressApp.CloneObject.CloneObjectModule()
    Me.ConditionalAppearanceModule1 = New DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule()
    Me.ViewVariantsModule1 = New DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule()
    Me.SecurityComplex1 = New DevExpress.ExpressApp.Security.SecurityComplex()
    Me.AuthenticationStandard1 = New DevExpress.ExpressApp.Security.AuthenticationStandard()
    Me.FileAttachmentsWindowsFormsModule1 = New DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentsWindowsFormsModule()
    Me.HtmlPropertyEditorWindowsFormsModule1 = New DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlPropertyEditorWindowsFormsModule()
    Me.PivotChartModuleBase1 = New DevExpress.ExpressApp.PivotChart.PivotChartModuleBase()
    Me.PivotChartWindowsFormsModule1 = New DevExpress.ExpressApp.PivotChart.Win.PivotChartWindowsFormsModule()
    Me.AuditTrailModule2 = New DevExpress.ExpressApp.AuditTrail.AuditTrailModule()
    Me.TreeListEditorsWindowsFormsModule1 = New DevExpress.ExpressApp.TreeListEditors.Win.TreeListEditorsWindowsFormsModule()
    Me.TreeListEditorsModuleBase1 = New DevExpress.ExpressApp.TreeListEditors.TreeListEditorsModuleBase()
    Me.ReportsWindowsFormsModule1 = New DevExpress.ExpressApp.Reports.Win.ReportsWindowsFormsModule()
    Me.ReportsModule1 = New DevExpress.ExpressApp.Reports.ReportsModule()
    Me.SchedulerWindowsFormsModule1 = New DevExpress.ExpressApp.Scheduler.Win.SchedulerWindowsFormsModule()
    Me.SchedulerModuleBase1 = New DevExpress.ExpressApp.Scheduler.SchedulerModuleBase()
    Me.KpiModule1 = New DevExpress.ExpressApp.Kpi.KpiModule()
    Me.ChartModule1 = New DevExpress.ExpressApp.Chart.ChartModule()
    Me.ChartWindowsFormsModule1 = New DevExpress.ExpressApp.Chart.Win.ChartWindowsFormsModule()
    Me.PivotGridModule1 = New DevExpress.ExpressApp.PivotGrid.PivotGridModule()
    Me.PivotGridWindowsFormsModule1 = New DevExpress.ExpressApp.PivotGrid.Win.PivotGridWindowsFormsModule()
    Me.CSharpModule1 = New AlroNix.Module.CSharp.CSharpModule()
    Me.NotificationsModule1 = New DevExpress.ExpressApp.Notifications.NotificationsModule()
    Me.NotificationsWindowsFormsModule1 = New DevExpress.ExpressApp.Notifications.Win.NotificationsWindowsFormsModule()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'module5
    '
    Me.module5.AllowValidationDetailsAccess = True
    Me.module5.IgnoreWarningAndInformationRules = False
    '
    'sqlConnection1
    '
    Me.sqlConnection1.ConnectionString = "Data Source=(local);Initial Catalog=AlroNix;Integrated Security=SSPI;Pooling" & _
        "=false"
    Me.sqlConnection1.FireInfoMessageEventOnUserErrors = False
    '
    'ViewVariantsModule1
    '
    Me.ViewVariantsModule1.ShowAdditionalNavigation = True
    '
    'SecurityComplex1
    '
    Me.SecurityComplex1.Authentication = Me.AuthenticationStandard1
    Me.SecurityComplex1.RoleType = GetType(DevExpress.Persistent.BaseImpl.Role)
    Me.SecurityComplex1.UserType = GetType(DevExpress.Persistent.BaseImpl.User)
    '
    'AuthenticationStandard1
    '
    Me.AuthenticationStandard1.LogonParametersType = GetType(ChangeLogon)
    '
    'PivotChartModuleBase1
    '
    Me.PivotChartModuleBase1.ShowAdditionalNavigation = False
    '
    'AuditTrailModule2
    '
    Me.AuditTrailModule2.AuditDataItemPersistentType = GetType(DevExpress.Persistent.BaseImpl.AuditDataItemPersistent)
    '
    'ReportsModule1
    '
    Me.ReportsModule1.EnableInplaceReports = True
    Me.ReportsModule1.ReportDataType = GetType(DevExpress.Persistent.BaseImpl.ReportData)
    '
    'NotificationsModule1
    '
    Me.NotificationsModule1.NotificationsRefreshInterval = System.TimeSpan.Parse("00:05:00")
    Me.NotificationsModule1.NotificationsStartDelay = System.TimeSpan.Parse("00:00:05")
    Me.NotificationsModule1.ShowNotificationsWindow = True
    '
    'AlroNixWindowsFormsApplication
    '
    Me.ApplicationName = "AlroNix"
    Me.Connection = Me.sqlConnection1
    Me.Modules.Add(Me.module1)
    Me.Modules.Add(Me.module2)
    Me.Modules.Add(Me.module6)
    Me.Modules.Add(Me.CloneObjectModule1)
    Me.Modules.Add(Me.ConditionalAppearanceModule1)
    Me.Modules.Add(Me.module5)
    Me.Modules.Add(Me.ViewVariantsModule1)
    Me.Modules.Add(Me.securityModule1)
    Me.Modules.Add(Me.AuditTrailModule2)
    Me.Modules.Add(Me.KpiModule1)
    Me.Modules.Add(Me.NotificationsModule1)
    Me.Modules.Add(Me.module3)
    Me.Modules.Add(Me.FileAttachmentsWindowsFormsModule1)
    Me.Modules.Add(Me.HtmlPropertyEditorWindowsFormsModule1)
    Me.Modules.Add(Me.PivotChartModuleBase1)
    Me.Modules.Add(Me.PivotChartWindowsFormsModule1)
    Me.Modules.Add(Me.module7)
    Me.Modules.Add(Me.ReportsModule1)
    Me.Modules.Add(Me.ReportsWindowsFormsModule1)
    Me.Modules.Add(Me.TreeListEditorsModuleBase1)
    Me.Modules.Add(Me.TreeListEditorsWindowsFormsModule1)
    Me.Modules.Add(Me.ChartModule1)
    Me.Modules.Add(Me.ChartWindowsFormsModule1)
    Me.Modules.Add(Me.PivotGridModule1)
    Me.Modules.Add(Me.PivotGridWindowsFormsModule1)
    Me.Modules.Add(Me.SchedulerModuleBase1)
    Me.Modules.Add(Me.SchedulerWindowsFormsModule1)
    Me.Modules.Add(Me.NotificationsWindowsFormsModule1)
    Me.Modules.Add(Me.module4)
    Me.Modules.Add(Me.CSharpModule1)
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.NavBarControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.LayoutControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.GridControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Localization.PreviewControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.BarControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Security.ServerDataLogLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.RichEditControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.TreeListControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.VerticalGridControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.XtraEditorsLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Localization.LargeStringEditFindFormLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Templates.MainFormTemplateLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Templates.DetailViewFormTemplateLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Templates.NestedFrameTemplateLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Templates.LookupControlTemplateLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Win.Templates.PopupFormTemplateLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlEditorControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.PivotChart.PivotGridLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.PivotChart.ChartLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.PivotChart.AnalysisControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Reports.Win.ReportControlLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Scheduler.SchedulerModuleBaseLocalizer))
    Me.ResourcesExportedToModel.Add(GetType(DevExpress.ExpressApp.Scheduler.Win.SchedulerControlLocalizer))
    Me.Security = Me.SecurityComplex1
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub
  ''' <summary>
  ''' Designer-created module and security components. InitializeComponent instantiates and
  ''' configures them and registers them with the application.
  ''' </summary>
  Friend WithEvents CloneObjectModule1 As DevExpress.ExpressApp.CloneObject.CloneObjectModule
  Friend WithEvents ConditionalAppearanceModule1 As DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule
  Friend WithEvents ViewVariantsModule1 As DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule
  Friend WithEvents SecurityComplex1 As DevExpress.ExpressApp.Security.SecurityComplex
  Friend WithEvents AuthenticationStandard1 As DevExpress.ExpressApp.Security.AuthenticationStandard
  Friend WithEvents FileAttachmentsWindowsFormsModule1 As DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentsWindowsFormsModule
  Friend WithEvents HtmlPropertyEditorWindowsFormsModule1 As DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlPropertyEditorWindowsFormsModule
  Friend WithEvents PivotChartModuleBase1 As DevExpress.ExpressApp.PivotChart.PivotChartModuleBase
  Friend WithEvents PivotChartWindowsFormsModule1 As DevExpress.ExpressApp.PivotChart.Win.PivotChartWindowsFormsModule
  Friend WithEvents AuditTrailModule2 As DevExpress.ExpressApp.AuditTrail.AuditTrailModule
  Friend WithEvents TreeListEditorsWindowsFormsModule1 As DevExpress.ExpressApp.TreeListEditors.Win.TreeListEditorsWindowsFormsModule
  Friend WithEvents TreeListEditorsModuleBase1 As DevExpress.ExpressApp.TreeListEditors.TreeListEditorsModuleBase
  Friend WithEvents ReportsWindowsFormsModule1 As DevExpress.ExpressApp.Reports.Win.ReportsWindowsFormsModule
  Friend WithEvents ReportsModule1 As DevExpress.ExpressApp.Reports.ReportsModule
  Friend WithEvents SchedulerWindowsFormsModule1 As DevExpress.ExpressApp.Scheduler.Win.SchedulerWindowsFormsModule
  Friend WithEvents SchedulerModuleBase1 As DevExpress.ExpressApp.Scheduler.SchedulerModuleBase
  Friend WithEvents KpiModule1 As DevExpress.ExpressApp.Kpi.KpiModule
  Friend WithEvents ChartModule1 As DevExpress.ExpressApp.Chart.ChartModule
  Friend WithEvents ChartWindowsFormsModule1 As DevExpress.ExpressApp.Chart.Win.ChartWindowsFormsModule
  Friend WithEvents PivotGridModule1 As DevExpress.ExpressApp.PivotGrid.PivotGridModule
  Friend WithEvents PivotGridWindowsFormsModule1 As DevExpress.ExpressApp.PivotGrid.Win.PivotGridWindowsFormsModule
  Friend WithEvents CSharpModule1 As AlroNix.Module.CSharp.CSharpModule
  Friend WithEvents NotificationsModule1 As DevExpress.ExpressApp.Notifications.NotificationsModule
  Friend WithEvents NotificationsWindowsFormsModule1 As DevExpress.ExpressApp.Notifications.Win.NotificationsWindowsFormsModule

  ''' <summary>
  ''' InitializeComponent must run here so that modules, Security and the logon parameter type are
  ''' in place before the framework starts the application.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    components = Nothing
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' With a debugger attached, the schema is updated in place and the mismatch is marked handled.
  ''' Otherwise an exception is thrown, so outside debugging the database must already match the
  ''' application's version.
  ''' </summary>
  Private Sub AlroNixWindowsFormsApplication_DatabaseVersionMismatch(sender As System.Object, e As DevExpress.ExpressApp.DatabaseVersionMismatchEventArgs) Handles Me.DatabaseVersionMismatch
    If System.Diagnostics.Debugger.IsAttached Then
      e.Updater.Update()
      e.Handled = True
    Else
      Throw New InvalidOperationException("The application cannot connect to the specified database, because the latter doesn't exist or its version is older than that of the application." & ControlChars.CrLf & "This error occurred  because the automatic database update was disabled when the application was started without debugging." & ControlChars.CrLf & "To avoid this error, you should either start the application under Visual Studio in debug mode, or modify the source code of the 'DatabaseVersionMismatch' event handler to enable automatic database update, or manually create a database using the 'DBUpdater' tool." & ControlChars.CrLf & "Anyway, refer to the 'Update Application and Database Versions' help topic at http://www.devexpress.com/Help/?document=ExpressApp/CustomDocument2795.htm for more detailed information. If this doesn't help, please contact our Support Team at http://www.devexpress.com/Support/Center/")
    End If
  End Sub

  Protected Overrides Function GetTraceLogDirectory() As String
    Return MyBase.GetTraceLogDirectory
  End Function

  ''' <summary>
  ''' Keeps every base logon-window controller and adds CreateLogonWindowsControllerVC, so it is
  ''' active on the logon window.
  ''' </summary>
  Protected Overrides Function CreateLogonWindowControllers() As List(Of Controller)
    Dim ControllersConnect As New CreateLogonWindowsControllerVC

    Dim logonWindowControllers = MyBase.CreateLogonWindowControllers()

    logonWindowControllers.Add(ControllersConnect)

    Return logonWindowControllers
  End Function

  ''' <summary>
  ''' Builds an XPO provider from whichever of the connection string or connection object the event
  ''' arguments carry.
  ''' </summary>
  Protected Overrides Sub CreateDefaultObjectSpaceProvider(ByVal args As DevExpress.ExpressApp.CreateCustomObjectSpaceProviderEventArgs)
    args.ObjectSpaceProvider = New XPObjectSpaceProvider(args.ConnectionString, args.Connection)
  End Sub

  ''' <summary>
  ''' Runs after the base logon so that SecuritySystem.CurrentUserId identifies the signed-in user.
  ''' That user is looked up by Oid, and all of their locks are released through a separate
  ''' UnitOfWork on the same data layer. Both the unit of work and the object space are disposed
  ''' before the remote push. Releasing at logon also clears locks left by a session that ended
  ''' without logging off.
  ''' </summary>
  Protected Overrides Sub OnLoggedOn(args As DevExpress.ExpressApp.LogonEventArgs)
    MyBase.OnLoggedOn(args)

    Dim objSpace As XPObjectSpace = CType(Me.ObjectSpaceProvider.CreateObjectSpace, XPObjectSpace)
    Dim UOW As UnitOfWork = New UnitOfWork(objSpace.Session.DataLayer)

    Dim CurrentUser As DevExpress.Persistent.BaseImpl.User = objSpace.FindObject(Of User)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", SecuritySystem.CurrentUserId))

    LockingModule.ReleaseAllLocking(UOW, CurrentUser)
    UOW.Dispose()
    objSpace.Dispose()

    SISPushInfoSSL()
  End Sub

  ''' <summary>
  ''' Repeats the lock release from OnLoggedOn when the session ends. It uses the user still
  ''' reported by SecuritySystem.CurrentUserId after the base logoff processing.
  ''' </summary>
  Protected Overrides Sub OnLoggingOff(args As DevExpress.ExpressApp.LoggingOffEventArgs)
    MyBase.OnLoggingOff(args)

    Dim objSpace As XPObjectSpace = CType(Me.ObjectSpaceProvider.CreateObjectSpace, XPObjectSpace)
    Dim UOW As UnitOfWork = New UnitOfWork(objSpace.Session.DataLayer)

    Dim CurrentUser As DevExpress.Persistent.BaseImpl.User = objSpace.FindObject(Of User)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", SecuritySystem.CurrentUserId))

    LockingModule.ReleaseAllLocking(UOW, CurrentUser)
    UOW.Dispose()
    objSpace.Dispose()
  End Sub

  ''' <summary>
  ''' Sends the signed-in user's name and full name to a remote handler. The data are serialized to
  ''' JSON, AES-encrypted, wrapped in UTF-8 bytes and Base64-encoded, which mirrors the decoding in
  ''' GetSISSecurity. The text returned by the handler becomes GLOBAL_ActivityID. Any failure is
  ''' swallowed and leaves that global unchanged.
  ''' </summary>
  Private Sub SISPushInfoSSL()
    Dim psi As New PushInfoClass()
    Dim sconn As String = ""

    Try
      Dim objSpace As XPObjectSpace = CType(Me.ObjectSpaceProvider.CreateObjectSpace, XPObjectSpace)
      Dim UOW As UnitOfWork = New UnitOfWork(objSpace.Session.DataLayer)

      Dim CurrentUser As DevExpress.Persistent.BaseImpl.User = objSpace.FindObject(Of User)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", SecuritySystem.CurrentUserId))

      psi.UserName = CurrentUser.UserName
      psi.FullName = CurrentUser.FullName
      UOW.Dispose()
      objSpace.Dispose()
      sconn = JsonConvert.SerializeObject(psi)

      Dim encrypkey As String = "<ENCRYPTION_KEY>"
      Dim encriv As String = "<ENCRYPTION_IV>"

      sconn = EncryptDecrypt.AESEncrypt(sconn, encrypkey, encriv)
      sconn = Convert.ToBase64String(Encoding.UTF8.GetBytes(sconn))

      ' The encoded payload is appended to the query as is, without URL escaping.
      Dim vstring As String = "http://service.example/Chat/PushInfoSSL.ashx?id=" & sconn
      Dim request As HttpWebRequest = TryCast(WebRequest.Create(vstring), HttpWebRequest)
      Using response As HttpWebResponse = TryCast(request.GetResponse(), HttpWebResponse)
        Using reader As StreamReader = New StreamReader(response.GetResponseStream())
          sconn = reader.ReadToEnd()
        End Using
      End Using

      GeneralFunction.GLOBAL_ActivityID = sconn
    Catch ex As Exception

    End Try
  End Sub
End Class
