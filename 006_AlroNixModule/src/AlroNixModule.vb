' Configures the application module: it declares which library business types to export and which
' framework modules it depends on, and at construction it sets the person full-name format and
' registers two rolling date ranges. During setup it hooks custom collection-source creation, adds
' model interface extenders and adds node generator updaters for list views and their columns. The
' framework constructs the module before calling Setup and the model-building overrides.
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model.DomainLogics
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.Kpi

Public NotInheritable Class AlroNixModule
	Inherits ModuleBase
       ''' <summary>
       ''' Holds designer components; Dispose releases them only when disposing is true and the
       ''' container exists.
       ''' </summary>
       Private components As System.ComponentModel.IContainer = Nothing
       Protected Overrides Sub Dispose(ByVal disposing As Boolean)
           If disposing AndAlso components IsNot Nothing Then
               components.Dispose()
           End If
           MyBase.Dispose(disposing)
       End Sub

	#Region "Component Designer generated code"
	''' <summary>
	''' Required method for Designer support - do not modify 
	''' the contents of this method with the code editor.
	''' </summary>
	Private Sub InitializeComponent()
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.HCategory))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.Analysis))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.ReportData))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.Role))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.AuditDataItemPersistent))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.BasicUser))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.FileAttachmentBase))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.Note))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.PhoneType))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.PropertyBagDescriptor))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.SimpleUser))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.State))
		Me.AdditionalExportedTypes.Add(GetType(DevExpress.ExpressApp.Reports.ReportParametersObjectBase))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.SystemModule.SystemModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Objects.BusinessClassLibraryCustomizationModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.AuditTrail.AuditTrailModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.CloneObject.CloneObjectModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Validation.ValidationModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Security.SecurityModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Kpi.KpiModule))
		Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Notifications.NotificationsModule))
	End Sub

	#End Region

       Public Sub New()
           InitializeComponent()
           ' The first argument is the display pattern, last name first; the second is the
           ' criteria expression for the full-name value, whose argument order differs from the
           ' display order.
           DevExpress.Persistent.BaseImpl.Person.SetFullNameFormat("{LastName} {FirstName} {MiddleName}", "concat(FirstName, MiddleName, LastName)")
           ' Both points anchor on 1 January 1995, the start offset by zero days and the end by
           ' today's day of the year, so the range spans as much of 1995 as has passed of the
           ' current year; on day 40 the end is 40 days after 1 January 1995. Today is read once
           ' here, so the range does not move while this instance lives.
           Dim l_BuildIn1995Range As New DateRange("Rolling 1995", New RangePoint(New DateTime(1995, 1, 1), 0, TimeIntervalType.Day),
                                         New RangePoint(New DateTime(1995, 1, 1), Date.Today.DayOfYear, TimeIntervalType.Day))
           DateRangeRepository.RegisterRange(l_BuildIn1995Range)
           ' The same rolling window, anchored on 1 January 1996.
           Dim l_BuildIn1996Range As New DateRange("Rolling 1996", New RangePoint(New DateTime(1996, 1, 1), 0, TimeIntervalType.Day),
                                         New RangePoint(New DateTime(1996, 1, 1), Date.Today.DayOfYear, TimeIntervalType.Day))
           DateRangeRepository.RegisterRange(l_BuildIn1996Range)
       End Sub
       Public Overrides Sub Setup(ByVal application As XafApplication)
           MyBase.Setup(application)
           ' Every collection-source creation request from the application is routed to this
           ' shared helper handler.
           AddHandler application.CreateCustomCollectionSource, AddressOf LinqCollectionSourceHelper.CreateCustomCollectionSource
       End Sub
       Public Overrides Sub ExtendModelInterfaces(ByVal extenders As ModelInterfaceExtenders)
           MyBase.ExtendModelInterfaces(extenders)
           ' Some node types get several extenders, such as list views with three interfaces and
           ' columns with two; each adds its members to the same model node.
           extenders.Add(Of IModelListView, IModelListViewExtender)()
           extenders.Add(Of IModelColumn, IModelColumnExtender)()
           extenders.Add(Of IModelClass, IModelClassAllowSort)()
           extenders.Add(Of IModelMember, IModelMemberAllowSort)()
           extenders.Add(Of IModelListView, IModelListViewAllowSort)()
           extenders.Add(Of IModelColumn, IModelColumnAllowSort)()
           extenders.Add(Of IModelAction, IModelActionExtender)()
           extenders.Add(Of IModelListView, IModelListViewLinq)()
           extenders.Add(Of IModelOptions, IModelOptionsExtender)()
           extenders.Add(Of IModelDetailView, IModelDetailViewExtender)()
       End Sub
       Public Overrides Sub AddGeneratorUpdaters(ByVal updaters As ModelNodesGeneratorUpdaters)
           MyBase.AddGeneratorUpdaters(updaters)
           ' These updaters take part when the model's list-view nodes and their column nodes are
           ' generated.
           updaters.Add(New ModelListViewLinqNodesGeneratorUpdater())
           updaters.Add(New ModelListViewLinqColumnsNodesGeneratorUpdater())
       End Sub
       ''' <summary>
       ''' Returns the base list unchanged, so this module adds no startup popup actions.
       ''' </summary>
       Public Overrides Function GetStartupActions() As System.Collections.Generic.IList(Of DevExpress.ExpressApp.Actions.PopupWindowShowAction)
           Dim retList As System.Collections.Generic.IList(Of DevExpress.ExpressApp.Actions.PopupWindowShowAction)
           retList = MyBase.GetStartupActions()
           Return retList
       End Function
   End Class
