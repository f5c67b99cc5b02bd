' Extends the module's OperationalLog controller for the web client. On activation it switches off
' the clone, save and edit actions on certain views, chosen by Id, and turns them back on at
' deactivation. On the support detail view it fills the log's empty references from the current
' user's contact. One action opens a new support log, prefilled, in its own object space. Another
' opens a filter popup bound to the user's work place. A third, run on that popup's object,
' previews the work place's report limited to logs created inside the chosen time window.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Reports.Web
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Xpo
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.BaseImpl
Partial Public Class OperationalLog_VC
    Inherits AlroNix.[Module].OperationalLog_VC

    Private _XafReport As XafReport

    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le concepteur de composants.
        InitializeComponent()

        'Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Each action is switched off under the empty key, and OnDeactivated sets that same key back
    ''' to True for the same view Ids, so the two lists must be changed together.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If View.Id = "OperationLog_ViewLogs_PopUp_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
        End If
        If View.Id = "OperationalLog_ListView_Support" Then
            Frame.GetController(Of DevExpress.ExpressApp.Web.SystemModule.ListViewController).EditAction.Active.SetItemValue("", False)
        End If



        If View.Id = "ReportViewer_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' Defaults come from the signed-in user's Contacts record, that contact's work place, the
        ' work state flagged IsOperationalLog, and the parameters matching both; if any lookup
        ' fails, nothing is set.
        If View.Id = "OperationalLog_DetailView_Support" Then
            Dim IOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim OperationalLogP As OperationalLog = TryCast(View.SelectedObjects.Item(0), OperationalLog)
            Dim AppUser As User = IOS.GetObjectByKey(Of User)(IOS.GetKeyValue(SecuritySystem.CurrentUser))
            Dim C As Contacts = IOS.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", AppUser))
            Dim WP As WorkPlace = If(C Is Nothing, Nothing, IOS.FindObject(Of WorkPlace)(CriteriaOperator.Parse("Customers=?", C.Customers)))
            Dim WS As WorkState = IOS.FindObject(Of WorkState)(CriteriaOperator.Parse("IsOperationalLog = True"))
            If (WP Is Nothing = False) And (WS Is Nothing = False) Then
                Dim OperationalLogParameters As OperationalLogParameters = IOS.FindObject(Of OperationalLogParameters)(CriteriaOperator.Parse("CustomersFrom=? AND WorkPlace=?", WP.CustomersFrom, WP))
                If (OperationalLogParameters Is Nothing) = False Then
                    ' Only properties that are still Nothing are filled, so values already on the
                    ' log are kept; C is known here because WP is looked up only when C exists.
                    With OperationalLogP
                        If .Customers Is Nothing Then .Customers = C.Customers
                        If .CustomersFrom Is Nothing Then .CustomersFrom = WP.CustomersFrom
                        If .OperationalLogParameters Is Nothing Then .OperationalLogParameters = OperationalLogParameters
                        If .WorkPlace Is Nothing Then .WorkPlace = WP
                        If .WorkState Is Nothing Then .WorkState = WS
                    End With
                End If
            End If
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "OperationLog_ViewLogs_PopUp_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
        End If
        If View.Id = "OperationalLog_ListView_Support" Then
            Frame.GetController(Of DevExpress.ExpressApp.Web.SystemModule.ListViewController).EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "ReportViewer_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub
    ''' <summary>
    ''' The report comes from the parameters of the first OperationalLog found for the popup's work
    ''' place; with no work place, or no such log, the action does nothing.
    ''' </summary>
    Private Sub aOperationLog_PrintLog_Execute_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOperationLog_PrintLog_Execute.Execute
        Dim OS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim ol_VL_PU As OperationLog_ViewLogs_PopUp = TryCast(View.SelectedObjects.Item(0), OperationLog_ViewLogs_PopUp)
        Dim OL As OperationalLog = If(ol_VL_PU.WorkPlace Is Nothing, Nothing, OS.FindObject(Of OperationalLog)(CriteriaOperator.Parse("WorkPlace.Oid=?", ol_VL_PU.WorkPlace.Oid)))
        If OL Is Nothing = False Then
            Dim R As ReportData = OL.OperationalLogParameters.ReportData
            ' The date's own time of day is discarded and replaced by the separate hour and minute
            ' fields, so a FromDateHour of 8 and a FromDateMin of 30 give that day at 08:30:00.
            Dim FromDate As Date = New DateTime(ol_VL_PU.FromDate.Date.Year, ol_VL_PU.FromDate.Date.Month, ol_VL_PU.FromDate.Date.Day, ol_VL_PU.FromDateHour, ol_VL_PU.FromDateMin, 0)
            Dim ToDate As Date = New DateTime(ol_VL_PU.ToDate.Date.Year, ol_VL_PU.ToDate.Date.Month, ol_VL_PU.ToDate.Date.Day, ol_VL_PU.ToDateHour, ol_VL_PU.ToDateMin, 0)
            ' Both bounds are exclusive, so a log created exactly at FromDate or ToDate is left
            ' out.
            Dim XPC_OL As New XPCollection(Of OperationalLog)(OS.Session, CriteriaOperator.Parse("WorkPlace.Oid=? AND  ObjectCreated<? AND ObjectCreated>?", ol_VL_PU.WorkPlace.Oid, ToDate, FromDate))
            ' The loop builds an Oid list. With Oids A and B it gives "Oid in('A','B','"; removing
            ' the last two characters leaves "Oid in('A','B'", and the closing bracket completes
            ' it.
            Dim RString As String = "Oid in('"
            If XPC_OL.Count > 0 Then
                For Each O As OperationalLog In XPC_OL
                    RString += O.Oid.ToString + "','"
                Next
            Else
                ' With no matching logs the criterion is "1=2", which matches nothing; its length
                ' of 3 skips the trimming below.
                RString = "1=2"
            End If
            If RString.Length > 3 Then
                RString = RString.Remove(RString.Length - 2, 2)
                RString = RString + ")"
            End If
            Frame.GetController(Of WebReportServiceController).ShowPreview(R, CriteriaOperator.Parse(RString))

        End If

    End Sub

    ''' <summary>
    ''' A fresh object space keeps the popup object's edits apart from the list view's space; the
    ''' detail view created at the end is a root view on it.
    ''' </summary>
    Private Sub aOperationLog_PrintLogs_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOperationLog_PrintLogs.Execute
        Dim OS_NEW As XPObjectSpace = Application.CreateObjectSpace
        ' GetObject reloads the first selected log inside the new space, so that its CustomersFrom
        ' can be assigned to the popup object from the same space.
        Dim OL As OperationalLog = If(View.SelectedObjects.Count > 0, OS_NEW.GetObject(View.SelectedObjects.Item(0)), Nothing)
        Dim O_VL_PU As OperationLog_ViewLogs_PopUp = OS_NEW.CreateObject(Of OperationLog_ViewLogs_PopUp)()
        ' The view Id picks the work place type: the support list uses the user's 'General' work
        ' place, the HFR list its 'HFR' one, and on any other view WorkPlace stays unset.
        If View.Id = "OperationalLog_ListView_Support" Then
            Dim AppUser As User = OS_NEW.GetObjectByKey(Of User)(OS_NEW.GetKeyValue(SecuritySystem.CurrentUser))
            Dim C As Contacts = OS_NEW.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", AppUser))
            Dim WP As WorkPlace = If(C Is Nothing, Nothing, OS_NEW.FindObject(Of WorkPlace)(CriteriaOperator.Parse("Customers=? and OperationalLogType='General'", C.Customers)))

            O_VL_PU.WorkPlace = WP
        End If
        If View.Id = "OperationalLog_ListView_Support_HFR" Then
            Dim AppUser As User = OS_NEW.GetObjectByKey(Of User)(OS_NEW.GetKeyValue(SecuritySystem.CurrentUser))
            Dim C As Contacts = OS_NEW.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", AppUser))
            Dim WP As WorkPlace = If(C Is Nothing, Nothing, OS_NEW.FindObject(Of WorkPlace)(CriteriaOperator.Parse("Customers=? and OperationalLogType='HFR'", C.Customers)))

            O_VL_PU.WorkPlace = WP
        End If

        ' CustomersFrom is taken from the first selected log; with no row selected it stays empty.
        If OL IsNot Nothing Then O_VL_PU.CustomersFrom = OL.CustomersFrom
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(OS_NEW, "OperationLog_ViewLogs_PopUp_DetailView", True, O_VL_PU)
        e.ShowViewParameters.TargetWindow = TargetWindow.Current
        e.ShowViewParameters.NewWindowTarget = NewWindowTarget.Default
    End Sub

    ''' <summary>
    ''' Lookups run in the current view's space. GetObject then brings each found object into the
    ''' new space where the log is created, so the log and all its references belong to one space
    ''' that the new detail view edits.
    ''' </summary>
    Private Sub aOperationaLog_CreateNewSupportLog_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOperationaLog_CreateNewSupportLog.Execute

        Dim xOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim OS As XPObjectSpace = Application.CreateObjectSpace()

        Dim AppUser As User = xOS.GetObjectByKey(Of User)(xOS.GetKeyValue(SecuritySystem.CurrentUser))
        Dim C As Contacts = xOS.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", AppUser))
        Dim WP As WorkPlace = If(C Is Nothing, Nothing, xOS.FindObject(Of WorkPlace)(CriteriaOperator.Parse("Customers=?", C.Customers)))
        Dim WS As WorkState = xOS.FindObject(Of WorkState)(CriteriaOperator.Parse("IsOperationalLog = True"))
        If (WP Is Nothing = False) And (WS Is Nothing = False) Then
            Dim OperationalLogParameters As OperationalLogParameters = xOS.FindObject(Of OperationalLogParameters)(CriteriaOperator.Parse("CustomersFrom=? AND WorkPlace=?", WP.CustomersFrom, WP))
            If (OperationalLogParameters Is Nothing) = False Then
                Dim SLP_NEW As OperationalLog = New OperationalLog(OS.Session)
                With SLP_NEW
                    .Customers = OS.GetObject(Of Customers)(C.Customers)
                    .CustomersFrom = OS.GetObject(Of CustomersFrom)(WP.CustomersFrom)
                    .OperationalLogParameters = OS.GetObject(Of OperationalLogParameters)(OperationalLogParameters)
                    .WorkPlace = OS.GetObject(Of WorkPlace)(WP)
                    .WorkState = OS.GetObject(Of WorkState)(WS)
                End With
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(OS, "OperationalLog_DetailView_Support", True, SLP_NEW)
                e.ShowViewParameters.TargetWindow = TargetWindow.Current
                e.ShowViewParameters.NewWindowTarget = NewWindowTarget.Default
            End If
        End If
        ' When a lookup failed, no view was created and nothing holds the new space, so it is
        ' disposed here; otherwise the created view keeps it.
        If e.ShowViewParameters.CreatedView Is Nothing Then OS.Dispose()

    End Sub


End Class
