' Controls several subcontractor-facing screens of a web application and the actions that manage
' which navigation items a subcontractor role is denied. OnActivated hides the list Edit action
' for a fixed set of list view ids and, for four of them, limits rows to the partner linked to the
' current user's contact; OnDeactivated re-enables Edit for the same ids. The two navigation
' popups rebuild a per-user copy of the application's navigation tree as ModelNavigation rows
' keyed by the current user id, then grey out items the selected role already has. Their Execute
' handlers add or delete NavigationItemRole rows. A further action writes a stored dashboard file
' to disk and hands its connection settings to a viewer page through global variables.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports System.Web
Imports DevExpress.ExpressApp.SystemModule
Imports AlroNix.Module
Imports DevExpress.Data.Filtering
Imports System.IO
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Web
Imports DevExpress.ExpressApp.Web.SystemModule

Partial Public Class SubcontractorVC
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' The pattern has no wildcard characters, so this test picks out this one view id, like
        ' the equality tests below.
        If View.Id Like "SubcontractorRoles_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            ' The Active list is keyed by the string given here; OnDeactivated sets the same ""
            ' key back to True, so both methods must keep using the same key or Edit stays hidden.
            _EditAction.Active.SetItemValue("", False)
        End If

        If View.Id = "WorkSheet_Header_ListView_Subcontractor" Or View.Id = "WorkSheet_Header_ListView_Subcontractor_Closed" Or View.Id = "WorkSheet_Header_ListView_Subcontractor_Ready" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", False)
        End If

        If View.Id = "CRM_Opportunities_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", False)
            ' The contact is found by matching its User against the current user as fetched into
            ' this view's object space, so the comparison is made within one session.
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _ContactFromUser As Contacts = _ObjectSpace.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", _ObjectSpace.GetObject(SecuritySystem.CurrentUser)))
            If _ContactFromUser IsNot Nothing Then
                If _ContactFromUser.Customers IsNot Nothing Then
                    ' Only rows whose Customers is the contact's partner are shown; for a partner
                    ' with Oid X the criterion becomes Customers.Oid = X. The named "ByPartner"
                    ' entry replaces any earlier entry with that key, so it is not added twice.
                    CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Customers.Oid = ?", _ContactFromUser.Customers.Oid)
                Else
                    ' "1=2" is never true, so a contact without a partner sees an empty list
                    ' rather than every record.
                    CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                ' A user with no linked contact also gets the always-false filter and an empty
                ' list.
                CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If
        End If

        ' Same partner filter as above, applied to contracts.
        If View.Id = "Contracts_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", False)
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _ContactFromUser As Contacts = _ObjectSpace.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", _ObjectSpace.GetObject(SecuritySystem.CurrentUser)))
            If _ContactFromUser IsNot Nothing Then
                If _ContactFromUser.Customers IsNot Nothing Then
                    CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Customers.Oid = ?", _ContactFromUser.Customers.Oid)
                Else
                    CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If
        End If

        ' Same partner filter as above, applied to offers.
        If View.Id = "OfferInHeader_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", False)
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _ContactFromUser As Contacts = _ObjectSpace.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", _ObjectSpace.GetObject(SecuritySystem.CurrentUser)))
            If _ContactFromUser IsNot Nothing Then
                If _ContactFromUser.Customers IsNot Nothing Then
                    CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Customers.Oid = ?", _ContactFromUser.Customers.Oid)
                Else
                    CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If
        End If

        If View.Id = "RegistryHeader_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", False)
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _ContactFromUser As Contacts = _ObjectSpace.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", _ObjectSpace.GetObject(SecuritySystem.CurrentUser)))
            If _ContactFromUser IsNot Nothing Then
                If _ContactFromUser.Customers IsNot Nothing Then
                    ' Registry rows are restricted twice: to the user's partner and to registry
                    ' types whose RegistryCRMType equals 2.
                    CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Customers.Oid = ? AND RegistryType.RegistryCRMType = 2", _ContactFromUser.Customers.Oid)
                Else
                    CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                CType(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If
        End If

        ' This view only hides Edit; it gets no partner filter.
        If View.Id = "SubcontractorDocuments_ListView" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", False)
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Each branch below mirrors one branch of OnActivated and resets the "" key to True, so
        ' the Edit action is not left hidden for the next view shown in this frame.
        MyBase.OnDeactivated()
        If View.Id Like "SubcontractorRoles_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "WorkSheet_Header_ListView_Subcontractor" Or View.Id = "WorkSheet_Header_ListView_Subcontractor_Closed" Or View.Id = "WorkSheet_Header_ListView_Subcontractor_Ready" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "CRM_Opportunities_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "Contracts_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "OfferInHeader_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "RegistryHeader_ListView_Subcontractor" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "SubcontractorDocuments_ListView" Then
            Dim _EditAction As ActionBase = Frame.GetController(Of ListViewController)().EditAction
            _EditAction.Active.SetItemValue("", True)
        End If
    End Sub

    Private Sub aSubcontractorNavigationDisable_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSubcontractorNavigationDisable.CustomizePopupWindowParams
        ' A separate object space is created for the popup list, and the UnitOfWork shares its
        ' data layer, so rows committed by the UnitOfWork can later be read through this object
        ' space.
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Using _uow As UnitOfWork = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        ' The current user's key must be a Guid for this cast; it becomes the MasterKey that
        ' separates one user's navigation snapshot from another's.
        Dim _MasterKey As Guid = CType(SecuritySystem.CurrentUserId, Guid)
        Dim _xpCollection As XPCollection(Of ModelNavigation) = New XPCollection(Of ModelNavigation)(_uow, CriteriaOperator.Parse("MasterKey=?", _MasterKey))
        ' Earlier snapshot rows for this user are deleted and committed first, so opening the
        ' popup again does not pile up duplicate navigation rows.
        _uow.Delete(_xpCollection)
        _uow.CommitChanges()
        ' The popup list is built only when exactly one role is selected, since its greyed-out
        ' items reflect that single role's entries.
        If View.SelectedObjects.Count = 1 Then
            Dim _SubcontractorRoles As SubcontractorRoles = TryCast(View.SelectedObjects(0), SubcontractorRoles)
            If _SubcontractorRoles Is Nothing Then
                Return
            End If
            ' The role's existing NavigationItemRole rows are loaded through the object space
            ' session, not the UnitOfWork.
            Dim _xpCollectionNavigationItemByUser As XPCollection(Of NavigationItemRole) = New XPCollection(Of NavigationItemRole)(_ObjectSpace.Session, CriteriaOperator.Parse("SubcontractorRoles.Oid=?", _SubcontractorRoles.Oid))
            Dim _RootNavigationItems As IModelRootNavigationItems = CType(Application.Model, IModelApplicationNavigationItems).NavigationItems
            ' Each top-level navigation item starts its own subtree with no parent;
            ' RecursiveAddModelNavigation then walks every descendant.
            For Each _ModelNavigationItem As IModelNavigationItem In _RootNavigationItems.Items
                RecursiveAddModelNavigation(_uow, _MasterKey, Nothing, _ModelNavigationItem)
            Next
            _uow.CommitChanges()
            ' The collection source reads back the rows just committed, limited to this user's
            ' MasterKey and ordered by Index.
            Dim _cs As CollectionSource = New CollectionSource(_ObjectSpace, GetType(ModelNavigation))
            _cs.BeginUpdateCriteria()
            _cs.Criteria.Add("Filter1", CriteriaOperator.Parse("MasterKey=?", _MasterKey))
            _cs.EndUpdateCriteria()
            _cs.Sorting.Add(New DevExpress.Xpo.SortProperty("Index", DevExpress.Xpo.DB.SortingDirection.Ascending))
            ' Each snapshot row is compared with each of the role's entries by item id. For
            ' example, if the role already has an entry "Reports", the "Reports" row and all its
            ' descendants get Navigation_Enabled False. These flags are set on objects in this
            ' object space and are not committed here.
            For Each _ModelNavigation As ModelNavigation In _cs.Collection
                For Each _NavigationItemRole As NavigationItemRole In _xpCollectionNavigationItemByUser
                    If _NavigationItemRole.ChoiceActionItemId = _ModelNavigation.Name Then
                        Me.RecursiveDeny(_ModelNavigation)
                    End If
                Next
            Next
            ' The popup shows the prepared collection source in the ModelNavigation_ListView
            ' layout; the False argument creates it as a non-root view.
            e.View = Application.CreateListView("ModelNavigation_ListView", _cs, False)
            If _SubcontractorRoles IsNot Nothing Then
                ' The role's ShortName is appended in parentheses to the view caption so the popup
                ' shows which role is being edited.
                e.View.Caption &= " (" & _SubcontractorRoles.ShortName & ")"
            End If
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Every selected role is paired with every navigation row picked in the popup, so 2 roles and
    ''' 3 items give 6 lookups.
    ''' </summary>
    Private Sub aSubcontractorNavigationDisable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSubcontractorNavigationDisable.Execute
        Dim _ObjectSpace As IObjectSpace = View.ObjectSpace
        For Each _SubcontractorRoles As SubcontractorRoles In View.SelectedObjects
            For Each _ModelNavigation As ModelNavigation In e.PopupWindow.View.SelectedObjects
                Dim _NavigationItemRole As NavigationItemRole = _ObjectSpace.FindObject(Of NavigationItemRole)(CriteriaOperator.Parse("SubcontractorRoles.Oid=? and ChoiceActionItemId=?", _SubcontractorRoles.Oid, _ModelNavigation.Name))
                ' A denial row is created only if none exists for this role and item id, so
                ' picking an already-denied item adds nothing.
                If _NavigationItemRole Is Nothing Then
                    _NavigationItemRole = _ObjectSpace.CreateObject(Of NavigationItemRole)()
                    ' The role is fetched into this object space before it is assigned, so the new
                    ' row and the role it references share one object space.
                    _NavigationItemRole.SubcontractorRoles = _ObjectSpace.GetObject(_SubcontractorRoles)
                    _NavigationItemRole.ChoiceActionItemId = _ModelNavigation.Name
                End If
            Next
        Next
        ' All created rows are saved in a single commit after both loops finish.
        _ObjectSpace.CommitChanges()
    End Sub
    ''' <summary>
    ''' Builds the same popup list as the disable action, so the user sees which items the role
    ''' already has marked as denied before choosing items to release.
    ''' </summary>
    Private Sub aSubcontractorNavigationEnable_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSubcontractorNavigationEnable.CustomizePopupWindowParams
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Using _uow As UnitOfWork = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _MasterKey As Guid = CType(SecuritySystem.CurrentUserId, Guid)
        Dim _xpCollection As XPCollection(Of ModelNavigation) = New XPCollection(Of ModelNavigation)(_uow, CriteriaOperator.Parse("MasterKey=?", _MasterKey))
        _uow.Delete(_xpCollection)
        _uow.CommitChanges()
        If View.SelectedObjects.Count = 1 Then
            Dim _SubcontractorRoles As SubcontractorRoles = TryCast(View.SelectedObjects(0), SubcontractorRoles)
            If _SubcontractorRoles Is Nothing Then
                Return
            End If
            Dim _xpCollectionNavigationItemByUser As XPCollection(Of NavigationItemRole) = New XPCollection(Of NavigationItemRole)(_ObjectSpace.Session, CriteriaOperator.Parse("SubcontractorRoles.Oid=?", _SubcontractorRoles.Oid))
            Dim _RootNavigationItems As IModelRootNavigationItems = CType(Application.Model, IModelApplicationNavigationItems).NavigationItems
            For Each _ModelNavigationItem As IModelNavigationItem In _RootNavigationItems.Items
                RecursiveAddModelNavigation(_uow, _MasterKey, Nothing, _ModelNavigationItem)
            Next
            _uow.CommitChanges()
            Dim _cs As CollectionSource = New CollectionSource(_ObjectSpace, GetType(ModelNavigation))
            _cs.BeginUpdateCriteria()
            _cs.Criteria.Add("Filter1", CriteriaOperator.Parse("MasterKey=?", _MasterKey))
            _cs.EndUpdateCriteria()
            _cs.Sorting.Add(New DevExpress.Xpo.SortProperty("Index", DevExpress.Xpo.DB.SortingDirection.Ascending))
            For Each _ModelNavigation As ModelNavigation In _cs.Collection
                For Each _NavigationItemRole As NavigationItemRole In _xpCollectionNavigationItemByUser
                    If _NavigationItemRole.ChoiceActionItemId = _ModelNavigation.Name Then
                        Me.RecursiveDeny(_ModelNavigation)
                    End If
                Next
            Next
            e.View = Application.CreateListView("ModelNavigation_ListView", _cs, False)
            If _SubcontractorRoles IsNot Nothing Then
                e.View.Caption &= " (" & _SubcontractorRoles.ShortName & ")"
            End If
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Reverses the disable action: each selected item id that has a NavigationItemRole row for a
    ''' selected role loses that row.
    ''' </summary>
    Private Sub aSubcontractorNavigationEnable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSubcontractorNavigationEnable.Execute
        Dim _ObjectSpace As IObjectSpace = View.ObjectSpace
        For Each _SubcontractorRoles As SubcontractorRoles In View.SelectedObjects
            For Each _ModelNavigation As ModelNavigation In e.PopupWindow.View.SelectedObjects
                Dim _NavigationItemRole As NavigationItemRole = _ObjectSpace.FindObject(Of NavigationItemRole)(CriteriaOperator.Parse("SubcontractorRoles.Oid=? and ChoiceActionItemId=?", _SubcontractorRoles.Oid, _ModelNavigation.Name))
                ' Item ids with no stored row are skipped, so enabling an item that was never
                ' denied does nothing.
                If _NavigationItemRole IsNot Nothing Then
                    _ObjectSpace.Delete(_NavigationItemRole)
                End If
            Next
        Next
        _ObjectSpace.CommitChanges()
    End Sub
    ''' <summary>
    ''' Builds the snapshot depth-first, creating a parent's row before its children's rows. Each
    ''' row copies the model item's Id, Caption and ImageName, and the Id becomes Name, which the
    ''' role entries are matched against.
    ''' </summary>
    Public Sub RecursiveAddModelNavigation(ByVal _uow As UnitOfWork, ByVal _MasterKey As Guid, ByVal _ModelNavigationParent As ModelNavigation, ByVal _IModelNavigationItem As IModelNavigationItem)
        Dim _ModelNavigation As ModelNavigation = New ModelNavigation(_uow)
        _ModelNavigation.Parent = _ModelNavigationParent
        _ModelNavigation.Name = _IModelNavigationItem.Id
        _ModelNavigation.Navigation_Caption = _IModelNavigationItem.Caption
        _ModelNavigation.Navigation_ImageName = _IModelNavigationItem.ImageName
        _ModelNavigation.MasterKey = _MasterKey
        ' Each row is committed as soon as it is filled in, before any of its children are
        ' created.
        _uow.CommitChanges()
        If _IModelNavigationItem.Items.Count > 0 Then
            For Each _ModelNavigationItem As IModelNavigationItem In _IModelNavigationItem.Items
                RecursiveAddModelNavigation(_uow, _MasterKey, _ModelNavigation, _ModelNavigationItem)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets the flag on the given row and every descendant reached through Children; a leaf simply
    ''' sets its own flag.
    ''' </summary>
    Public Sub RecursiveDeny(ByVal _ModelNavigation As ModelNavigation)
        _ModelNavigation.Navigation_Enabled = False
        If _ModelNavigation.Children.Count > 0 Then
            For Each _ChildNavigation As ModelNavigation In _ModelNavigation.Children
                RecursiveDeny(_ChildNavigation)
            Next
        End If
    End Sub

    Private Sub aSubcontractorDocuments_OpenDashboardWithViewer_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSubcontractorDocuments_OpenDashboardWithViewer.Execute
        Dim _xpoObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The action reads the first selected object, so at least one row must be selected; any
        ' other object type ends the action.
        Dim obj As SubcontractorDocuments = TryCast(View.SelectedObjects(0), SubcontractorDocuments)
        If obj Is Nothing Then
            Return
        End If

        ' GetFileName keeps only the file-name part of the stored name, so the file is written
        ' directly into the temporary folder area under that name.
        Dim _TempFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetTempPath, System.IO.Path.GetFileName(obj.File.FileName))
        ' FileMode.Create overwrites any earlier file with the same name, so opening the same
        ' document twice reuses one temporary path.
        Dim _Stream As System.IO.FileStream = New System.IO.FileStream(_TempFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        obj.File.SaveToStream(_Stream)
        ' The stream is closed before the existence check and before the viewer is pointed at the
        ' file, so the file content has been written out by the time the page reads it.
        _Stream.Close()
        If System.IO.File.Exists(_TempFile) Then
            ' These globals are the only link to the viewer page. The last action run sets what
            ' the viewer opens, and an XML_SqlType outside the three listed cases leaves the
            ' previous SQL type string in place.
            GLOBAL_DASHBOARD_XML_DashboardXmlFile = _TempFile
            GLOBAL_DASHBOARD_XML_UserName = obj.XML_UserName
            GLOBAL_DASHBOARD_XML_Password = obj.XML_Password
            GLOBAL_DASHBOARD_XML_ServerName = obj.XML_ServerName
            GLOBAL_DASHBOARD_XML_DatabaseName = obj.XML_DatabaseName
            Select Case obj.XML_SqlType
                Case eSQLType.MSSQL
                    GLOBAL_DASHBOARD_XML_SQLType = "MSSQL"
                Case eSQLType.MYSQL
                    GLOBAL_DASHBOARD_XML_SQLType = "MYSQL"
                Case eSQLType.PostgreSQL
                    GLOBAL_DASHBOARD_XML_SQLType = "PSQL"
            End Select
            ' The startup script opens the viewer page in a new browser window when the response
            ' reaches the client; the script key names this registration.
            WebWindow.CurrentRequestWindow.RegisterStartupScript("ShowCustomFormScriptKey", String.Format("window.open('{0}');", "Controls/DashboardViewer.aspx"))
        End If

    End Sub
End Class
