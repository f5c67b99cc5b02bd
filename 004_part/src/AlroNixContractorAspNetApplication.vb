' Sets up the subcontractor web application: it builds the framework modules, a SQL connection and
' username/password security, then adds the modules to Modules in a fixed order.
' OnObjectSpaceCreated stores each new object space in _ocur, and OnLoggedOn later runs its
' contact and subcontractor queries through that stored space. When the check in OnLoggedOn fails,
' ForceLogout ends the logon and redirects. The DatabaseVersionMismatch handler decides whether a
' schema mismatch is updated on the spot or stops startup.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Web
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Persistent.BaseImpl
Imports System.Web
Imports System.Web.Security

''' <summary>
''' Web application for subcontractors. After sign-on, a user stays logged on only if their contact
''' belongs to a customer that is registered as a subcontractor.
''' </summary>
Public Class AlroNixContractorAspNetApplication
    Inherits WebApplication

    ''' <summary>
    ''' Each new object space replaces this one. OnLoggedOn queries through it, so it must already
    ''' be set when logon completes.
    ''' </summary>
    Private _ocur As XPObjectSpace



    ''' <summary>
    ''' Every module field below is created and added to Modules in InitializeComponent.
    ''' SecurityComplex1 and AuthenticationStandard1 are not added as modules; they become the
    ''' application's security instead.
    ''' </summary>
    Private module1 As DevExpress.ExpressApp.SystemModule.SystemModule
    Private module2 As DevExpress.ExpressApp.Web.SystemModule.SystemAspNetModule
    Private module5 As DevExpress.ExpressApp.Validation.ValidationModule
    Private module6 As DevExpress.ExpressApp.Objects.BusinessClassLibraryCustomizationModule
    Private securityModule1 As DevExpress.ExpressApp.Security.SecurityModule
    Friend WithEvents AuditTrailModule1 As DevExpress.ExpressApp.AuditTrail.AuditTrailModule
    Friend WithEvents ConditionalAppearanceModule1 As DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule
    Friend WithEvents FileAttachmentsAspNetModule1 As DevExpress.ExpressApp.FileAttachments.Web.FileAttachmentsAspNetModule
    Friend WithEvents HtmlPropertyEditorAspNetModule1 As DevExpress.ExpressApp.HtmlPropertyEditor.Web.HtmlPropertyEditorAspNetModule
    Friend WithEvents ViewVariantsModule1 As DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule
    ''' <summary>
    ''' Assigned to the application's Security, with AuthenticationStandard1 as its logon method and
    ''' the base library's User and Role as its persistent types.
    ''' </summary>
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
    ''' <summary>
    ''' Assigned to the application's Connection in InitializeComponent, so it reaches
    ''' CreateDefaultObjectSpaceProvider through args.
    ''' </summary>
    Private sqlConnection1 As SqlConnection

    Public Sub New()
        ' InitializeComponent runs inside the constructor, so modules, connection and security are
        ' all set before the framework starts using the application.
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Under the debugger the database schema is updated automatically. Otherwise startup stops
    ''' with an exception rather than running against a missing or older database.
    ''' </summary>
    Private Sub AlroNixContractorAspNetApplication_DatabaseVersionMismatch(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.DatabaseVersionMismatchEventArgs) Handles Me.DatabaseVersionMismatch
        If System.Diagnostics.Debugger.IsAttached Then
            e.Updater.Update()
            ' Marking the event handled tells the framework that the mismatch is resolved, so
            ' startup continues after the update.
            e.Handled = True
        Else
            Dim message = "The application cannot connect to the specified database, because the latter doesn't exist or its version is older than that of the application." & ControlChars.CrLf & _
                "This error occurred  because the automatic database update was disabled when the application was started without debugging." & ControlChars.CrLf & _
                "To avoid this error, you should either start the application under Visual Studio in debug mode, or modify the source code of the 'DatabaseVersionMismatch' event handler to enable automatic database update, " & _
                "or manually create a database using the 'DBUpdater' tool." & ControlChars.CrLf & _
                "Anyway, refer to the 'Update Application and Database Versions' help topic at http://www.devexpress.com/Help/?document=ExpressApp/CustomDocument2795.htm " & _
                "for more detailed information. If this doesn't help, please contact our Support Team at http://www.devexpress.com/Support/Center/"

            ' The exception ends startup; no object space is used against the mismatched database.
            Throw New InvalidOperationException(message)
        End If
    End Sub

    Protected Overrides Sub CreateDefaultObjectSpaceProvider(ByVal args As DevExpress.ExpressApp.CreateCustomObjectSpaceProviderEventArgs)
        ' XPObjectSpaceProvider creates XPObjectSpace instances, and that is what lets the
        ' DirectCast in OnObjectSpaceCreated succeed.
        args.ObjectSpaceProvider = New XPObjectSpaceProvider(args.ConnectionString, args.Connection)
    End Sub

    Private Sub InitializeComponent()
        Me.module1 = New DevExpress.ExpressApp.SystemModule.SystemModule()
        Me.module2 = New DevExpress.ExpressApp.Web.SystemModule.SystemAspNetModule()
        Me.module5 = New DevExpress.ExpressApp.Validation.ValidationModule()
        Me.module6 = New DevExpress.ExpressApp.Objects.BusinessClassLibraryCustomizationModule()
        Me.securityModule1 = New DevExpress.ExpressApp.Security.SecurityModule()
        Me.sqlConnection1 = New System.Data.SqlClient.SqlConnection()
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
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'module5
        '
        Me.module5.AllowValidationDetailsAccess = True
        '
        'sqlConnection1
        '
        Me.sqlConnection1.ConnectionString = "Data Source=(local);Initial Catalog=VelraTix;Integrated Security=SSPI;Pooling=" & _
    "false"
        Me.sqlConnection1.FireInfoMessageEventOnUserErrors = False
        '
        'AuditTrailModule1
        '
        Me.AuditTrailModule1.AuditDataItemPersistentType = GetType(DevExpress.Persistent.BaseImpl.AuditDataItemPersistent)
        '
        'ViewVariantsModule1
        '
        Me.ViewVariantsModule1.GenerateVariantsNode = True
        Me.ViewVariantsModule1.ShowAdditionalNavigation = False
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
        'AlroNixContractorAspNetApplication
        '
        Me.ApplicationName = "AlroNix"
        Me.Connection = Me.sqlConnection1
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
        Me.Modules.Add(Me.AlroNixModule1)
        Me.Modules.Add(Me.KpiModule1)
        Me.Modules.Add(Me.AlroNixAspNetModule1)
        Me.Security = Me.SecurityComplex1
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Three links must all exist: a contact for the current user, a customer on that contact, and
    ''' a subcontractor for that customer. If any one is missing, the user sees the refusal message
    ''' and is logged out.
    ''' </summary>
    Protected Overrides Sub OnLoggedOn(e As LogonEventArgs)
        MyBase.OnLoggedOn(e)
        ' This runs before the access check, so collection edit mode is set for every logon,
        ' including refused ones.
        DirectCast(Me.ShowViewStrategy, DevExpress.ExpressApp.Web.ShowViewStrategy).CollectionsEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
        ' CurrentUser is fetched into _ocur so the criterion compares against an object from the
        ' same object space. If several contacts point to one user, only the first one found is
        ' checked.
        Dim _contact As Contacts = _ocur.FindObject(Of Contacts)(DevExpress.Data.Filtering.CriteriaOperator.Parse("User = ?", _ocur.GetObject(DevExpress.ExpressApp.SecuritySystem.CurrentUser)))
        ' The three checks are nested. For example, a contact may be found and its Customers set,
        ' yet no Subcontractor may have that customer's Oid; that case is refused at the innermost
        ' branch.
        If Not _contact Is Nothing Then

            If Not _contact.Customers Is Nothing Then
                ' Only whether a match exists matters here; the found subcontractor is not used
                ' afterwards. The match is by key, so a subcontractor row counts as soon as its
                ' Customers reference has the same Oid.
                Dim _subcontractor As Subcontractor = _ocur.FindObject(Of Subcontractor)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Customers.Oid=?", _contact.Customers.Oid))
                ' When a subcontractor is found, none of the branches acts and the user stays
                ' logged on with the view settings made above.
                If _subcontractor Is Nothing Then
                    MsgBox("Ön nem jogosult a rendszer használatára !")
                    ForceLogout()
                End If
            Else
                ' A contact with no customer gets the same message as the other failures, so the
                ' user cannot tell which link is missing.
                MsgBox("Ön nem jogosult a rendszer használatára !")
                ForceLogout()
            End If
        Else

            ' This is reached when no contact references the current user.
            MsgBox("Ön nem jogosult a rendszer használatára !")
            ForceLogout()
        End If
    End Sub
    ''' <summary>
    ''' This runs for every object space the application creates, and each call overwrites _ocur, so
    ''' OnLoggedOn queries whichever space was created last.
    ''' </summary>
    Protected Overrides Sub OnObjectSpaceCreated(ByVal objectSpace As IObjectSpace)
        MyBase.OnObjectSpaceCreated(objectSpace)
        ' If an object space other than XPObjectSpace is ever created, this cast throws
        ' InvalidCastException.
        _ocur = DirectCast(objectSpace, XPObjectSpace)
    End Sub
    ''' <summary>
    ''' Clears the security logon, the ASP.NET session and the forms ticket. It then redirects to
    ''' the same URL, so the next request starts unauthenticated.
    ''' </summary>
    Private Sub ForceLogout()

        ' Security is logged off first, so that the rest of this request no longer runs as the
        ' refused user.
        SecuritySystem.Instance.Logoff()
        ' Abandon drops the session only after the current request finishes; the redirect below
        ' makes the next request start without it.
        System.Web.HttpContext.Current.Session.Abandon()
        ' Removes the forms authentication ticket, so the redirected request is not signed in
        ' again automatically.
        FormsAuthentication.SignOut()
        ' Redirect ends the current response, so nothing after a call to ForceLogout runs for this
        ' request.
        System.Web.HttpContext.Current.Response.Redirect(System.Web.HttpContext.Current.Request.Url.ToString())
    End Sub

End Class
