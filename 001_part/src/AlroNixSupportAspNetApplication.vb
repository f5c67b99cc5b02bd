' Configures the web application for the framework. The constructor creates the feature modules,
' sets their options and registers them in Modules, then assigns the SQL connection and the
' security strategy. The overridden provider factory supplies XPO object spaces. Each new object
' space is stored in a field, and the logon handler uses that field to look up the signed-in
' user's contact. If the user has no contact, or the contact has no customer, the handler signs
' the user out again.
Imports System
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.Data.Filtering
Imports DevExpress.DashboardWeb
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Web
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Chart
Imports DevExpress.ExpressApp.Kpi
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Updating
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.PivotChart
Imports DevExpress.Persistent.Base
Imports AlroNix.Module

''' <summary>
''' Web application that registers the feature modules, uses the support database connection and
''' security, and after sign-in checks that the user has a contact with a customer.
''' </summary>
Public Class AlroNixSupportAspNetApplication
    Inherits DevExpress.ExpressApp.Web.WebApplication
    ''' <summary>
    ''' Starts as Nothing and is replaced every time the framework creates an object space, so it
    ''' does not belong to any particular view.
    ''' </summary>
    Private _ocur As XPObjectSpace
    ''' <summary>
    ''' Framework modules that InitializeComponent creates and registers; the WithEvents fields
    ''' further down hold the remaining modules.
    ''' </summary>
    Private module1 As DevExpress.ExpressApp.SystemModule.SystemModule
    Private module2 As DevExpress.ExpressApp.Web.SystemModule.SystemAspNetModule
    Private module5 As DevExpress.ExpressApp.Validation.ValidationModule
    Private module6 As DevExpress.ExpressApp.Objects.BusinessClassLibraryCustomizationModule
    Private securityModule1 As DevExpress.ExpressApp.Security.SecurityModule

    ''' <summary>
    ''' Raised while the application starts when the stored database version does not match the
    ''' registered modules. Whichever branch runs decides whether startup goes on.
    ''' </summary>
    Private Sub AlroNixSupportAspNetApplication_DatabaseVersionMismatch(sender As Object, e As DatabaseVersionMismatchEventArgs) Handles Me.DatabaseVersionMismatch
        ' The database schema is updated automatically only when a debugger is attached. Otherwise
        ' startup stops with the exception below.
        If System.Diagnostics.Debugger.IsAttached Then
            ' Runs the schema update through the updater the event supplies, using the connection
            ' set in InitializeComponent.
            e.Updater.Update()
            ' Marks the version mismatch as resolved so the framework goes on starting.
            e.Handled = True
        Else
            ' Leaving the handler through this exception aborts startup, so the application does
            ' not run against a missing or outdated database.
            Throw New InvalidOperationException(
                "The application cannot connect to the specified database, because the latter doesn't exist or its version is older than that of the application." & ControlChars.CrLf &
                "This error occurred  because the automatic database update was disabled when the application was started without debugging." & ControlChars.CrLf &
                "To avoid this error, you should either start the application under Visual Studio in debug mode, or modify the source code of the 'DatabaseVersionMismatch' event handler to enable automatic database update, " &
                "or manually create a database using the 'DBUpdater' tool." & ControlChars.CrLf &
                "Anyway, refer to the 'Update Application and Database Versions' help topic at http://www.devexpress.com/Help/?document=ExpressApp/CustomDocument2795.htm for more detailed information. If this doesn't help, please contact our Support Team at http://www.devexpress.com/Support/Center/")
        End If
    End Sub

    ''' <summary>
    ''' All configuration happens here, so Modules, Connection and Security are filled before the
    ''' framework sets the application up.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    Private Sub InitializeComponent()
        Me.module1 = New DevExpress.ExpressApp.SystemModule.SystemModule()
        Me.module2 = New DevExpress.ExpressApp.Web.SystemModule.SystemAspNetModule()
        Me.module5 = New DevExpress.ExpressApp.Validation.ValidationModule()
        Me.module6 = New DevExpress.ExpressApp.Objects.BusinessClassLibraryCustomizationModule()
        Me.securityModule1 = New DevExpress.ExpressApp.Security.SecurityModule()
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection()
        Me.AuditTrailModule1 = New DevExpress.ExpressApp.AuditTrail.AuditTrailModule()
        Me.ConditionalAppearanceModule1 = New DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule()
        Me.FileAttachmentsAspNetModule1 = New DevExpress.ExpressApp.FileAttachments.Web.FileAttachmentsAspNetModule()
        Me.HtmlPropertyEditorAspNetModule1 = New DevExpress.ExpressApp.HtmlPropertyEditor.Web.HtmlPropertyEditorAspNetModule()
        Me.ViewVariantsModule1 = New DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule()
        Me.SecurityComplex1 = New DevExpress.ExpressApp.Security.SecurityComplex()
        Me.AuthenticationStandard1 = New DevExpress.ExpressApp.Security.AuthenticationStandard()
        Me.ChartAspNetModule1 = New DevExpress.ExpressApp.Chart.Web.ChartAspNetModule()
        Me.ChartModule1 = New DevExpress.ExpressApp.Chart.ChartModule()
        Me.CloneObjectModule1 = New DevExpress.ExpressApp.CloneObject.CloneObjectModule()
        Me.PivotChartAspNetModule1 = New DevExpress.ExpressApp.PivotChart.Web.PivotChartAspNetModule()
        Me.PivotChartModuleBase1 = New DevExpress.ExpressApp.PivotChart.PivotChartModuleBase()
        Me.PivotGridAspNetModule1 = New DevExpress.ExpressApp.PivotGrid.Web.PivotGridAspNetModule()
        Me.PivotGridModule1 = New DevExpress.ExpressApp.PivotGrid.PivotGridModule()
        Me.TreeListEditorsAspNetModule1 = New DevExpress.ExpressApp.TreeListEditors.Web.TreeListEditorsAspNetModule()
        Me.TreeListEditorsModuleBase1 = New DevExpress.ExpressApp.TreeListEditors.TreeListEditorsModuleBase()
        Me.ReportsAspNetModule1 = New DevExpress.ExpressApp.Reports.Web.ReportsAspNetModule()
        Me.ReportsModule1 = New DevExpress.ExpressApp.Reports.ReportsModule()
        Me.SchedulerAspNetModule1 = New DevExpress.ExpressApp.Scheduler.Web.SchedulerAspNetModule()
        Me.SchedulerModuleBase1 = New DevExpress.ExpressApp.Scheduler.SchedulerModuleBase()
        Me.AlroNixModule1 = New AlroNix.Module.AlroNixModule()
        Me.KpiModule1 = New DevExpress.ExpressApp.Kpi.KpiModule()
        Me.AlroNixAspNetModule1 = New AlroNix.Module.Web.AlroNixAspNetModule()
        Me.ReportsModuleV21 = New DevExpress.ExpressApp.ReportsV2.ReportsModuleV2()
        Me.NotificationsModule1 = New DevExpress.ExpressApp.Notifications.NotificationsModule()
        Me.ReportsAspNetModuleV21 = New DevExpress.ExpressApp.ReportsV2.Web.ReportsAspNetModuleV2()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'module5
        '
        Me.module5.AllowValidationDetailsAccess = True
        Me.module5.IgnoreWarningAndInformationRules = False
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = "Data Source=(local);Initial Catalog=VelraTix;Integrated Sec" & _
    "urity=SSPI;Pooling=false"
        Me.SqlConnection1.FireInfoMessageEventOnUserErrors = False
        '
        'AuditTrailModule1
        '
        Me.AuditTrailModule1.AuditDataItemPersistentType = GetType(DevExpress.Persistent.BaseImpl.AuditDataItemPersistent)
        '
        'SecurityComplex1
        '
        Me.SecurityComplex1.Authentication = Me.AuthenticationStandard1
        Me.SecurityComplex1.RoleType = GetType(DevExpress.Persistent.BaseImpl.Role)
        Me.SecurityComplex1.UserType = GetType(DevExpress.Persistent.BaseImpl.User)
        '
        'AuthenticationStandard1
        '
        Me.AuthenticationStandard1.LogonParametersType = GetType(DevExpress.ExpressApp.Security.AuthenticationStandardLogonParameters)
        '
        'PivotChartModuleBase1
        '
        Me.PivotChartModuleBase1.ShowAdditionalNavigation = False
        '
        'ReportsModule1
        '
        Me.ReportsModule1.EnableInplaceReports = True
        Me.ReportsModule1.ReportDataType = GetType(DevExpress.Persistent.BaseImpl.ReportData)
        '
        'ReportsModuleV21
        '
        Me.ReportsModuleV21.EnableInplaceReports = True
        Me.ReportsModuleV21.ReportDataType = GetType(DevExpress.Persistent.BaseImpl.ReportDataV2)
        '
        'NotificationsModule1
        '
        Me.NotificationsModule1.NotificationsRefreshInterval = System.TimeSpan.Parse("00:05:00")
        Me.NotificationsModule1.NotificationsStartDelay = System.TimeSpan.Parse("00:00:05")
        Me.NotificationsModule1.ShowNotificationsWindow = True
        '
        'AlroNixSupportAspNetApplication
        '
        Me.ApplicationName = "AlroNix"
        Me.Connection = Me.SqlConnection1
        Me.Modules.Add(Me.module1)
        Me.Modules.Add(Me.module2)
        Me.Modules.Add(Me.module6)
        Me.Modules.Add(Me.ViewVariantsModule1)
        Me.Modules.Add(Me.ConditionalAppearanceModule1)
        Me.Modules.Add(Me.AuditTrailModule1)
        Me.Modules.Add(Me.module5)
        Me.Modules.Add(Me.HtmlPropertyEditorAspNetModule1)
        Me.Modules.Add(Me.FileAttachmentsAspNetModule1)
        Me.Modules.Add(Me.ChartModule1)
        Me.Modules.Add(Me.ChartAspNetModule1)
        Me.Modules.Add(Me.securityModule1)
        Me.Modules.Add(Me.CloneObjectModule1)
        Me.Modules.Add(Me.PivotChartModuleBase1)
        Me.Modules.Add(Me.PivotChartAspNetModule1)
        Me.Modules.Add(Me.PivotGridModule1)
        Me.Modules.Add(Me.PivotGridAspNetModule1)
        Me.Modules.Add(Me.TreeListEditorsModuleBase1)
        Me.Modules.Add(Me.TreeListEditorsAspNetModule1)
        Me.Modules.Add(Me.ReportsModule1)
        Me.Modules.Add(Me.ReportsAspNetModule1)
        Me.Modules.Add(Me.SchedulerModuleBase1)
        Me.Modules.Add(Me.SchedulerAspNetModule1)
        Me.Modules.Add(Me.KpiModule1)
        Me.Modules.Add(Me.ReportsModuleV21)
        Me.Modules.Add(Me.NotificationsModule1)
        Me.Modules.Add(Me.AlroNixModule1)
        Me.Modules.Add(Me.AlroNixAspNetModule1)
        Me.Modules.Add(Me.ReportsAspNetModuleV21)
        Me.Security = Me.SecurityComplex1
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Every object space this provider creates is an XPObjectSpace, and the DirectCast in
    ''' OnObjectSpaceCreated depends on that.
    ''' </summary>
    Protected Overrides Sub CreateDefaultObjectSpaceProvider(ByVal args As DevExpress.ExpressApp.CreateCustomObjectSpaceProviderEventArgs)
        ' Builds the XPO object space provider from the connection string and the Connection
        ' assigned in InitializeComponent.
        args.ObjectSpaceProvider = New DevExpress.ExpressApp.Xpo.XPObjectSpaceProvider(args.ConnectionString, args.Connection)
    End Sub

    Protected Overrides Sub OnLoggedOn(e As LogonEventArgs)
        ' The base call runs first, so the framework's own logon handling finishes before the
        ' contact check.
        MyBase.OnLoggedOn(e)
        ' Looks up the contact linked to the signed-in user through the object space most recently
        ' created. GetObject loads the user into that same object space so the criteria compares
        ' objects from one space.
        Dim _contact = Me._ocur.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", Me._ocur.GetObject(SecuritySystem.CurrentUser)))
        ' A signed-in user is let through only when a contact exists and its Customers reference
        ' is set. For example, a contact with no customer goes through the inner branch and is
        ' logged out.
        If _contact IsNot Nothing Then
            ' A contact with no customer is refused just like a user with no contact at all.
            If _contact.Customers Is Nothing Then
                ' Shows the same refusal message as the branch below before logging the user out.
                MsgBox("Ön nem jogosult a rendszer használatára !")
                ' ForceLogout ends the response with its redirect, so no code after this call runs
                ' for the request.
                ForceLogout()
            End If
        Else
            ' Reached when no contact references the current user.
            MsgBox("Ön nem jogosult a rendszer használatára !")
            ForceLogout()
        End If
    End Sub

    ''' <summary>
    ''' The DirectCast throws InvalidCastException if an object space of another type is ever
    ''' created.
    ''' </summary>
    Protected Overrides Sub OnObjectSpaceCreated(objectSpace As IObjectSpace)
        MyBase.OnObjectSpaceCreated(objectSpace)
        ' Keeps the most recently created object space. OnLoggedOn relies on this field being set
        ' before it runs.
        Me._ocur = DirectCast(objectSpace, XPObjectSpace)
    End Sub

    ''' <summary>
    ''' Logs off from security, ends the session and removes the forms ticket, then reloads the same
    ''' URL so the next request starts unauthenticated. The redirect ends the response, so it has to
    ''' stay last.
    ''' </summary>
    Private Sub ForceLogout()
        ' Clears the security system's current user first, so the rest of this request no longer
        ' runs as the refused user.
        SecuritySystem.Instance.Logoff()
        ' Session state is discarded once the current request ends.
        System.Web.HttpContext.Current.Session.Abandon()
        ' Removes the forms authentication ticket, so the redirected request has no signed-in
        ' identity.
        System.Web.Security.FormsAuthentication.SignOut()
        ' The single-argument Redirect ends the response, which is why this call has to come last.
        System.Web.HttpContext.Current.Response.Redirect(System.Web.HttpContext.Current.Request.Url.ToString())
    End Sub

    ''' <summary>
    ''' Modules created and configured in InitializeComponent; each is also added to Modules there.
    ''' </summary>
    Friend WithEvents AuditTrailModule1 As DevExpress.ExpressApp.AuditTrail.AuditTrailModule
    Friend WithEvents ConditionalAppearanceModule1 As DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule
    Friend WithEvents FileAttachmentsAspNetModule1 As DevExpress.ExpressApp.FileAttachments.Web.FileAttachmentsAspNetModule
    Friend WithEvents HtmlPropertyEditorAspNetModule1 As DevExpress.ExpressApp.HtmlPropertyEditor.Web.HtmlPropertyEditorAspNetModule
    Friend WithEvents ViewVariantsModule1 As DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule
    Friend WithEvents SecurityComplex1 As DevExpress.ExpressApp.Security.SecurityComplex
    Friend WithEvents AuthenticationStandard1 As DevExpress.ExpressApp.Security.AuthenticationStandard
    Friend WithEvents ChartAspNetModule1 As DevExpress.ExpressApp.Chart.Web.ChartAspNetModule
    Friend WithEvents ChartModule1 As DevExpress.ExpressApp.Chart.ChartModule
    Friend WithEvents CloneObjectModule1 As DevExpress.ExpressApp.CloneObject.CloneObjectModule
    Friend WithEvents PivotChartAspNetModule1 As DevExpress.ExpressApp.PivotChart.Web.PivotChartAspNetModule
    Friend WithEvents PivotChartModuleBase1 As DevExpress.ExpressApp.PivotChart.PivotChartModuleBase
    Friend WithEvents PivotGridAspNetModule1 As DevExpress.ExpressApp.PivotGrid.Web.PivotGridAspNetModule
    Friend WithEvents PivotGridModule1 As DevExpress.ExpressApp.PivotGrid.PivotGridModule
    Friend WithEvents TreeListEditorsAspNetModule1 As DevExpress.ExpressApp.TreeListEditors.Web.TreeListEditorsAspNetModule
    Friend WithEvents TreeListEditorsModuleBase1 As DevExpress.ExpressApp.TreeListEditors.TreeListEditorsModuleBase
    Friend WithEvents ReportsAspNetModule1 As DevExpress.ExpressApp.Reports.Web.ReportsAspNetModule
    Friend WithEvents ReportsModule1 As DevExpress.ExpressApp.Reports.ReportsModule
    Friend WithEvents SchedulerAspNetModule1 As DevExpress.ExpressApp.Scheduler.Web.SchedulerAspNetModule
    Friend WithEvents SchedulerModuleBase1 As DevExpress.ExpressApp.Scheduler.SchedulerModuleBase
    Friend WithEvents AlroNixModule1 As AlroNix.Module.AlroNixModule
    Friend WithEvents KpiModule1 As DevExpress.ExpressApp.Kpi.KpiModule
    Friend WithEvents AlroNixAspNetModule1 As AlroNix.Module.Web.AlroNixAspNetModule
    Friend WithEvents ReportsModuleV21 As DevExpress.ExpressApp.ReportsV2.ReportsModuleV2
    Friend WithEvents NotificationsModule1 As DevExpress.ExpressApp.Notifications.NotificationsModule
    Friend WithEvents ReportsAspNetModuleV21 As DevExpress.ExpressApp.ReportsV2.Web.ReportsAspNetModuleV2

    ''' <summary>
    ''' Visual Basic names are case-insensitive, so this is the same SqlConnection1 that
    ''' InitializeComponent configures and assigns to Connection.
    ''' </summary>
    Private sqlConnection1 As SqlConnection
End Class
