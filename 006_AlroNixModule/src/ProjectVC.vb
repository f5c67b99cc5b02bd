' Supplies the popup actions that attach people, customers, subcontractors and contacts to a
' project header or a project row, and hides the standard link, new and clone commands on the
' nested list views where those popups are used instead. Each action works in two steps. The
' CustomizePopupWindowParams handler builds a selection list view in a fresh object space. The
' matching Execute handler reads the rows picked in that popup and creates one link object per row
' in the current view's object space, tied to the master object of the nested list, then commits.
' The customer and subcontractor popups narrow their lists with an "Oid in(...)" criterion, built
' as a string from the Contacts records that point to a User.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports System.Collections.Generic
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.SystemModule

Partial Public Class ProjectVC
    Inherits ViewController

    ''' <summary>
    ''' InitializeComponent must run first because it creates the designer-declared actions and the
    ''' components container that RegisterActions then hands to this controller.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Switches the standard controllers off only for the six nested list views named below, so
    ''' that the popup actions in this class are the only way to add rows there.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If Me.View.Id = "ProjectHeader_ProjectHRPerson_ListView" Then
            ' The Active list of each controller is keyed by reason. OnDeactivated sets the same
            ' empty key back to True, so both methods must keep using the same key for the
            ' controllers to be re-enabled.
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If Me.View.Id = "ProjectHeader_ProjectSubcontractor_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If Me.View.Id = "ProjectHeader_ProjectCustomers_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If Me.View.Id = "ProjectRows_ProjectRowsCustomers_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If Me.View.Id = "ProjectRows_ProjectRowsHRPerson_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If Me.View.Id = "ProjectRows_ProjectRowsSubcontractor_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

    End Sub
    ''' <summary>
    ''' Mirrors OnActivated for the same six view ids, so the frame's shared controllers work
    ''' normally again once another view takes over the frame.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "ProjectHeader_ProjectHRPerson_ListView" Then
            ' Writing True under the same empty key replaces the False entry set on activation
            ' rather than adding a second reason, so the controller becomes active again.
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If Me.View.Id = "ProjectHeader_ProjectSubcontractor_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If Me.View.Id = "ProjectHeader_ProjectCustomers_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If Me.View.Id = "ProjectRows_ProjectRowsCustomers_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If Me.View.Id = "ProjectRows_ProjectRowsHRPerson_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If Me.View.Id = "ProjectRows_ProjectRowsSubcontractor_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

    End Sub
    Public Overridable Sub aProjectEditRow_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aProjectEditRow.Execute
        ' *** Kod Execute eseményhez
    End Sub
    Public Overridable Sub aProjectAddRow_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aProjectAddRow.Execute
        ' *** Kod Execute eseményhez
    End Sub
    Public Overridable Sub aProjectDeleteRow_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aProjectDeleteRow.Execute
        ' *** Kod Execute eseményhez
    End Sub

    ''' <summary>
    ''' Builds the popup for adding HR persons to a project row. The list is unfiltered, so every
    ''' HRPerson in the database is offered.
    ''' </summary>
    Private Sub aProjectRowsHRPerson_AddHRPerson_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProjectRowsHRPerson_AddHRPerson.CustomizePopupWindowParams
        ' *** Kód CustomizePopupWindowParams eseményhez
        Try


            Dim os1, os2 As XPObjectSpace
            Dim cs As CollectionSource
            Dim popupView As DevExpress.ExpressApp.View


            os1 = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' The popup gets its own object space, so browsing or selecting there does not touch
            ' the pending changes of the view behind it. The Execute handler therefore has to
            ' fetch each selected object again by key.
            os2 = CType(Application.CreateObjectSpace(), XPObjectSpace)


            cs = New CollectionSource(os2, GetType(HRPerson))
            ' The third argument creates the list view as a non-root view over the given
            ' collection source.
            popupView = Application.CreateListView("HRPerson_ListView", cs, False)



            ' Whatever is assigned here becomes e.PopupWindow.View in the matching Execute
            ' handler, which reads SelectedObjects from it.
            e.View = popupView
        Catch ex As Exception
            ' Any exception is caught and shown in a message box titled with a localized caption.
            ' If the popup view was not assigned by then, no selection list is offered.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        End Try


    End Sub

    ''' <summary>
    ''' Creates one ProjectRowsHRPerson link for each HR person picked in the popup, attached to the
    ''' ProjectRows that owns the current nested list, then saves them.
    ''' </summary>
    Private Sub aProjectRowsHRPerson_AddHRPerson_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProjectRowsHRPerson_AddHRPerson.Execute
        Try
            'Kitöltő sor
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            'Sor felvitele
            Dim os As XPObjectSpace
            Dim masterObject As ProjectRows


            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' The master is taken from the PropertyCollectionSource of the nested list. It is
            ' Nothing when that master is not a ProjectRows, and the check below turns that case
            ' into an error message.
            masterObject = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectRows)

            If (masterObject Is Nothing) Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' With three people selected, the loop creates three new link objects in the session
            ' of the view's object space. Selecting the same person twice in separate runs creates
            ' two links, because nothing here checks for an existing one.
            For Each selectedObjectsItem As HRPerson In e.PopupWindow.View.SelectedObjects
                Dim database As New ProjectRowsHRPerson(os.Session)
                With database
                    ' The master is fetched again by its Oid through os, so the reference set here
                    ' is the instance that belongs to the session of os.
                    .ProjectRows = os.GetObjectByKey(Of ProjectRows)(masterObject.Oid)
                    ' The selected HRPerson lives in the popup's separate object space. It is
                    ' re-read by Oid into os because XPO objects from another session cannot be
                    ' assigned to a property of an object in this session.
                    .HRPerson = os.GetObjectByKey(Of HRPerson)(selectedObjectsItem.Oid)
                End With
            Next
            ' CommitChanges saves every pending change in the view's object space, not only the
            ' new links. If an exception is thrown earlier in the loop, the links already created
            ' stay uncommitted in that object space.
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        End Try
    End Sub

    ''' <summary>
    ''' Builds the subcontractor popup for a project row. Only subcontractors reachable through a
    ''' User's Contacts record and that contact's Customers are listed.
    ''' </summary>
    Private Sub aProjectRowsSubcontractor_AddSubcontractor_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProjectRowsSubcontractor_AddSubcontractor.CustomizePopupWindowParams
        ' *** Kód CustomizePopupWindowParams eseményhez

        ' *** Jelentkezési felhasználó szűrése *****

        Try

            Dim os1, os2 As XPObjectSpace
            Dim cs As CollectionSource
            Dim popupView As DevExpress.ExpressApp.View
            Dim userlist As XPCollection(Of DevExpress.Persistent.BaseImpl.User)
            Dim strOids As String

            os1 = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            os2 = CType(Application.CreateObjectSpace(), XPObjectSpace)

            ' The collection source is bound to the popup's own object space, and the criterion
            ' set below is applied to it before the list view is created.
            cs = New CollectionSource(os2, GetType(Subcontractor))
            ' The XPCollection loads every User object in the session, so the filter covers
            ' customers linked to any user, not just the one who is logged on.
            userlist = New XPCollection(Of DevExpress.Persistent.BaseImpl.User)(os2.Session)

            Dim contactsList As Contacts
            ' The criterion is built as text: "Oid in(" followed by quoted Oids, each one ending
            ' in a comma.
            strOids = "Oid in("

            For Each appUser As DevExpress.Persistent.BaseImpl.User In userlist
                ' Looks for the Contacts record whose User property is this user. A user with no
                ' such record adds nothing to the list.
                contactsList = os2.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", appUser))
                If Not contactsList Is Nothing Then
                    If Not contactsList.Customers Is Nothing Then
                        ' FindObject returns a single match, so when several subcontractors share
                        ' the same Customers, only one of them is added for that contact.
                        Dim subcontractorDBRecord As Subcontractor = os2.FindObject(Of Subcontractor)( _
                                                    CriteriaOperator.Parse("Customers=?", _
                                                    contactsList.Customers))
                        If Not subcontractorDBRecord Is Nothing Then
                            ' Each Oid is quoted and followed by a comma. Two users tied to the
                            ' same customer add the same Oid twice, which leaves the set matched
                            ' by "in" unchanged.
                            strOids += "'" & subcontractorDBRecord.Oid.ToString & "',"
                        End If
                    End If
                End If
            Next
            ' Dropping the last character removes the trailing comma when at least one Oid was
            ' added, for example "Oid in('a','b'," becomes "Oid in('a','b'" and then "Oid
            ' in('a','b')". When nothing was added, it removes the opening parenthesis instead,
            ' leaving "Oid in".
            strOids = strOids.Remove(strOids.Length - 1, 1)
            strOids += ")"

            ' Begin/EndUpdateCriteria groups the clear and the add, so the collection applies the
            ' final criterion once.
            cs.BeginUpdateCriteria()
            cs.Criteria.Clear()
            ' Only a non-empty list can pass this test: the empty case ends up as "Oid in)", which
            ' is 7 characters long, while a single quoted Oid already makes the string longer than
            ' 8.
            If strOids.Length > 8 Then
                cs.Criteria.Add("1", CriteriaOperator.Parse(strOids))
            Else
                ' "1=2" is never true, so the popup shows an empty list when no user-linked
                ' subcontractor was found, instead of every row.
                cs.Criteria.Add("1", CriteriaOperator.Parse("1=2"))
            End If
            cs.EndUpdateCriteria()

            ' The popup list view is built over the filtered collection source, so only the
            ' allowed subcontractors can be selected.
            popupView = Application.CreateListView("Subcontractor_ListView", cs, False)
            e.View = popupView
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        End Try
        ' ***** Jelentkezési felhasználó szűrése *****
    End Sub

    ''' <summary>
    ''' Creates one ProjectRowsSubcontractor link for each subcontractor picked in the popup,
    ''' attached to the current ProjectRows, then commits. The steps are the same as in the HR
    ''' person handler for project rows.
    ''' </summary>
    Private Sub aProjectRowsSubcontractor_AddSubcontractor_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProjectRowsSubcontractor_AddSubcontractor.Execute
        Try
            'Kitöltő sor
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            'Sor felvitele
            Dim os As XPObjectSpace
            Dim masterObject As ProjectRows

            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' Nothing as the master means the nested list does not belong to a ProjectRows, and
            ' the next line reports that.
            masterObject = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectRows)

            If (masterObject Is Nothing) Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            For Each selectedObjectsItem As Subcontractor In e.PopupWindow.View.SelectedObjects()
                Dim database As New ProjectRowsSubcontractor(os.Session)
                With database
                    ' Re-reading both ends by Oid means every reference assigned here belongs to
                    ' the session of os, even though the selection came from the popup's object
                    ' space.
                    .ProjectRows = os.GetObjectByKey(Of ProjectRows)(masterObject.Oid)
                    .Subcontractor = os.GetObjectByKey(Of Subcontractor)(selectedObjectsItem.Oid)
                End With
            Next
            ' The commit covers all pending changes of the view's object space, including edits
            ' the user made before running the action.
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        End Try
    End Sub

    ''' <summary>
    ''' Builds the customer popup for a project row. Its list holds the Customers directly
    ''' referenced by a Contacts record that is tied to some User.
    ''' </summary>
    Private Sub aProjectRowsCustomers_AddRowsCustomers_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProjectRowsCustomers_AddRowsCustomers.CustomizePopupWindowParams
        ' VCode_PopupDialog
        ' *** Jelentkezési felhasználó szűrése *****
        Try

            Dim os1, os2 As XPObjectSpace
            Dim cs As CollectionSource
            Dim popupView As DevExpress.ExpressApp.View
            Dim userlist As XPCollection(Of DevExpress.Persistent.BaseImpl.User)
            Dim strOids As String

            os1 = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            os2 = CType(Application.CreateObjectSpace(), XPObjectSpace)

            cs = New CollectionSource(os2, GetType(Customers))
            userlist = New XPCollection(Of DevExpress.Persistent.BaseImpl.User)(os2.Session)

            Dim contactsList As Contacts
            strOids = "Oid in("

            ' Every stored User is visited, as in the subcontractor popup, and each contributes at
            ' most one Oid: the Customers of its Contacts record.
            For Each appUser As DevExpress.Persistent.BaseImpl.User In userlist
                contactsList = os2.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", appUser))
                If Not contactsList Is Nothing Then
                    If Not contactsList.Customers Is Nothing Then
                        ' Here the customer's own Oid goes into the list, with no subcontractor
                        ' lookup in between.
                        strOids += "'" & contactsList.Customers.Oid.ToString & "',"
                    End If
                End If
            Next

            ' Same trimming as in the subcontractor popup: with no Oids the string becomes "Oid
            ' in)", and the length test below swaps it for "1=2".
            strOids = strOids.Remove(strOids.Length - 1, 1)
            strOids += ")"

            cs.BeginUpdateCriteria()
            cs.Criteria.Clear()
            ' Any string longer than 8 characters holds at least one quoted Oid, so it is parsed
            ' as the real "Oid in(...)" criterion.
            If strOids.Length > 8 Then
                cs.Criteria.Add("1", CriteriaOperator.Parse(strOids))
            Else
                cs.Criteria.Add("1", CriteriaOperator.Parse("1=2"))
            End If
            cs.EndUpdateCriteria()

            popupView = Application.CreateListView("Customers_ListView", cs, False)
            e.View = popupView
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
        ' ***** Jelentkezési felhasználó szűrése *****
        ' VCode_EndPopupDialog
    End Sub


    ''' <summary>
    ''' Creates one ProjectRowsCustomers link for each customer picked in the popup, attached to the
    ''' ProjectRows behind the nested list, then commits.
    ''' </summary>
    Private Sub aProjectRowsCustomers_AddRowsCustomers_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProjectRowsCustomers_AddRowsCustomers.Execute
        Try
            'Kitöltő sor
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            'Sor felvitele
            Dim os As XPObjectSpace
            Dim masterObject As ProjectRows

            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' The chain of casts reads the owner of the nested collection. It must be a
            ' ProjectRows for this action to do anything.
            masterObject = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectRows)

            If (masterObject Is Nothing) Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            For Each selectedObjectsItem As Customers In e.PopupWindow.View.SelectedObjects
                Dim database As New ProjectRowsCustomers(os.Session)
                With database
                    ' Both the row and the customer are looked up by Oid in os, so the new link
                    ' never refers to an object from the popup's object space.
                    .ProjectRows = os.GetObjectByKey(Of ProjectRows)(masterObject.Oid)
                    .Customers = os.GetObjectByKey(Of Customers)(selectedObjectsItem.Oid)
                End With
            Next
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        End Try
    End Sub

    ''' <summary>
    ''' Builds the HR person popup for a project header. Like the project-row version, it is
    ''' unfiltered and runs in a separate object space.
    ''' </summary>
    Private Sub aProjectHRPerson_AddHRPerson_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProjectHRPerson_AddHRPerson.CustomizePopupWindowParams
        ' VCode_PopupDialog
        Try


            Dim os1, os2 As XPObjectSpace
            Dim cs As CollectionSource
            Dim popupView As DevExpress.ExpressApp.View


            os1 = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            os2 = CType(Application.CreateObjectSpace(), XPObjectSpace)


            ' The collection source over HRPerson has no criterion, so every HR person is offered.
            cs = New CollectionSource(os2, GetType(HRPerson))
            popupView = Application.CreateListView("HRPerson_ListView", cs, False)


            e.View = popupView
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
        ' VCode_EndPopupDialog
    End Sub

    ''' <summary>
    ''' Creates one ProjectHRPerson link for each HR person picked in the popup, attached to the
    ''' ProjectHeader behind the nested list, then commits.
    ''' </summary>
    Private Sub aProjectHRPerson_AddHRPerson_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProjectHRPerson_AddHRPerson.Execute
        Try
            'Kitöltő sor
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            'Sor felvitele
            Dim os As XPObjectSpace
            Dim masterObject As ProjectHeader

            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' The master is cast to ProjectHeader here. Running this action under a ProjectRows
            ' list therefore yields Nothing and raises the error message.
            masterObject = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectHeader)

            If (masterObject Is Nothing) Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            For Each selectedObjectsItem As HRPerson In e.PopupWindow.View.SelectedObjects()
                Dim database As New ProjectHRPerson(os.Session)
                With database
                    ' The master is assigned as read from the nested list's own collection source,
                    ' without being fetched again. Only the person from the popup is re-read by
                    ' key.
                    .ProjectHeader = masterObject
                    .HRPerson = os.GetObjectByKey(Of HRPerson)(selectedObjectsItem.Oid)

                End With
            Next
            ' All pending changes in the view's object space are saved together with the new
            ' links.
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        End Try
    End Sub

    ''' <summary>
    ''' Builds the customer popup for a project header. It filters in the same way as the
    ''' project-row customer popup: Customers referenced by a Contacts record tied to any User.
    ''' </summary>
    Private Sub aProjectCustomers_AddRowsCustomers_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProjectCustomers_AddRowsCustomers.CustomizePopupWindowParams
        ' VCode_PopupDialog
        ' *** Jelentkezési felhasználó szűrése *****
        Try

            Dim os1, os2 As XPObjectSpace
            Dim cs As CollectionSource
            Dim popupView As DevExpress.ExpressApp.View
            Dim userlist As XPCollection(Of DevExpress.Persistent.BaseImpl.User)
            Dim strOids As String

            os1 = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            os2 = CType(Application.CreateObjectSpace(), XPObjectSpace)

            ' The collection source belongs to the popup's own object space. Its criterion is
            ' replaced below before the list view is created from it.
            cs = New CollectionSource(os2, GetType(Customers))
            userlist = New XPCollection(Of DevExpress.Persistent.BaseImpl.User)(os2.Session)

            Dim contactsList As Contacts
            strOids = "Oid in("

            For Each appUser As DevExpress.Persistent.BaseImpl.User In userlist
                contactsList = os2.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", appUser))
                If Not contactsList Is Nothing Then
                    If Not contactsList.Customers Is Nothing Then
                        ' Each matching contact adds its Customers Oid, quoted and followed by a
                        ' comma.
                        strOids += "'" & contactsList.Customers.Oid.ToString & "',"
                    End If
                End If
            Next

            ' The trailing comma is removed and the parenthesis closed. An empty result ends up as
            ' "Oid in)" and falls to the "1=2" branch.
            strOids = strOids.Remove(strOids.Length - 1, 1)
            strOids += ")"

            cs.BeginUpdateCriteria()
            cs.Criteria.Clear()
            If strOids.Length > 8 Then
                cs.Criteria.Add("1", CriteriaOperator.Parse(strOids))
            Else
                cs.Criteria.Add("1", CriteriaOperator.Parse("1=2"))
            End If
            cs.EndUpdateCriteria()

            popupView = Application.CreateListView("Customers_ListView", cs, False)
            e.View = popupView
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
        ' ***** Jelentkezési felhasználó szűrése *****
        ' VCode_EndPopupDialog
    End Sub

    ''' <summary>
    ''' Creates one ProjectCustomers link for each customer picked in the popup, attached to the
    ''' current ProjectHeader, then commits.
    ''' </summary>
    Private Sub aProjectCustomers_AddRowsCustomers_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProjectCustomers_AddRowsCustomers.Execute
        Try
            'Kitöltő sor
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            'Sor felvitele
            Dim os As XPObjectSpace
            Dim masterObject As ProjectHeader

            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' Nothing here means the nested list is not owned by a ProjectHeader. The next check
            ' turns that into the message box.
            masterObject = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectHeader)

            If (masterObject Is Nothing) Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            For Each selectedObjectsItem As Customers In e.PopupWindow.View.SelectedObjects
                Dim database As New ProjectCustomers(os.Session)
                With database
                    ' The selected customer comes from the popup's object space, so it is fetched
                    ' again by Oid before being assigned.
                    .ProjectHeader = masterObject
                    .Customers = os.GetObjectByKey(Of Customers)(selectedObjectsItem.Oid)
                End With
            Next
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        End Try
    End Sub

    ''' <summary>
    ''' Builds the subcontractor popup for a project header. It applies the same user, contact,
    ''' customer and subcontractor chain as the project-row version, so an empty match shows an
    ''' empty list.
    ''' </summary>
    Private Sub aProjectSubcontractor_AddSubcontractor_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProjectSubcontractor_AddSubcontractor.CustomizePopupWindowParams
        ' VCode_PopupDialog
        ' *** Jelentkezési felhasználó szűrése *****
        Dim userlist As XPCollection(Of DevExpress.Persistent.BaseImpl.User)

        Try

            Dim os1, os2 As XPObjectSpace
            Dim cs As CollectionSource
            Dim popupView As DevExpress.ExpressApp.View
            Dim strOids As String

            os1 = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            os2 = CType(Application.CreateObjectSpace(), XPObjectSpace)

            cs = New CollectionSource(os2, GetType(Subcontractor))
            ' Loads every User in the popup's session. Each one can contribute at most one
            ' subcontractor Oid through its contact's customer.
            userlist = New XPCollection(Of DevExpress.Persistent.BaseImpl.User)(os2.Session)

            Dim contactsList As Contacts
            strOids = "Oid in("

            For Each appUser As DevExpress.Persistent.BaseImpl.User In userlist
                contactsList = os2.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", appUser))
                If Not contactsList Is Nothing Then
                    If Not contactsList.Customers Is Nothing Then
                        ' Only the single subcontractor returned by FindObject for this customer
                        ' is added.
                        Dim subcontractorDBRecord As Subcontractor = os2.FindObject(Of Subcontractor)( _
                            CriteriaOperator.Parse("Customers=?", _
                            contactsList.Customers))
                        If Not subcontractorDBRecord Is Nothing Then
                            strOids += "'" & subcontractorDBRecord.Oid.ToString & "',"
                        End If
                    End If
                End If
            Next
            ' The trailing comma is removed, or the opening parenthesis when the list is empty,
            ' before the closing parenthesis is added. The length test below relies on this
            ' trimming.
            strOids = strOids.Remove(strOids.Length - 1, 1)
            strOids += ")"

            cs.BeginUpdateCriteria()
            cs.Criteria.Clear()
            If strOids.Length > 8 Then
                cs.Criteria.Add("1", CriteriaOperator.Parse(strOids))
            Else
                cs.Criteria.Add("1", CriteriaOperator.Parse("1=2"))
            End If
            cs.EndUpdateCriteria()

            popupView = Application.CreateListView("Subcontractor_ListView", cs, False)
            e.View = popupView
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
        ' ***** Jelentkezési felhasználó szűrése *****
        ' VCode_EndPopupDialog
    End Sub

    ''' <summary>
    ''' Creates one ProjectSubcontractor link for each subcontractor picked in the popup, attached
    ''' to the current ProjectHeader, then commits.
    ''' </summary>
    Private Sub aProjectSubcontractor_AddSubcontractor_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProjectSubcontractor_AddSubcontractor.Execute
        Try
            'Kitöltő sor
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            'Sor felvitele
            Dim os As XPObjectSpace
            Dim masterObject As ProjectHeader

            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            masterObject = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectHeader)

            If (masterObject Is Nothing) Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            For Each selectedObjectsItem As Subcontractor In e.PopupWindow.View.SelectedObjects
                Dim database As New ProjectSubcontractor(os.Session)
                With database
                    ' The header is used as read from the nested list, while the subcontractor is
                    ' re-read by Oid into os.
                    .ProjectHeader = masterObject
                    .Subcontractor = os.GetObjectByKey(Of Subcontractor)(selectedObjectsItem.Oid)
                End With
            Next
            ' Saves the new links together with any other unsaved changes in the view's object
            ' space.
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        End Try
    End Sub

    ''' <summary>
    ''' Builds an unfiltered Contacts popup for a project header. Unlike the other popups, its error
    ''' message box uses a fixed caption instead of a localized one.
    ''' </summary>
    Private Sub aProjectCustomers_AddRowsContacts_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProjectCustomers_AddRowsContacts.CustomizePopupWindowParams
        ' VCode_PopupDialog
        Try
            Dim os As XPObjectSpace
            Dim cs As CollectionSource
            Dim popupView As DevExpress.ExpressApp.View

            ' A new object space keeps the popup's objects apart from the view's, so the Execute
            ' handler must bring each selected contact into its own object space.
            os = CType(Application.CreateObjectSpace(), XPObjectSpace)
            cs = New CollectionSource(os, GetType(Contacts))
            popupView = Application.CreateListView("Contacts_ListView", cs, False)

            e.View = popupView
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
        ' VCode_EndPopupDialog
    End Sub

    ''' <summary>
    ''' Creates one ProjectContacts link for each contact picked in the popup, attached to the
    ''' current ProjectHeader. There is no check for an empty selection, so with nothing picked the
    ''' loop does not run and only the commit happens.
    ''' </summary>
    Private Sub aProjectCustomers_AddRowsContacts_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProjectCustomers_AddRowsContacts.Execute
        Try
            Dim os As XPObjectSpace
            Dim masterObject As ProjectHeader

            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            masterObject = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectHeader)

            ' A master that is not a ProjectHeader gives Nothing, and the exception raised here
            ' goes straight to the message box.
            If (masterObject Is Nothing) Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            For Each selectedObjectsItem As Contacts In e.PopupWindow.View.SelectedObjects
                Dim database As New ProjectContacts(os.Session)
                With database
                    .ProjectHeader = masterObject
                    ' GetObject takes the popup's contact instance and returns its counterpart in
                    ' os. This serves the same purpose as the lookups by key in the other
                    ' handlers.
                    .Contacts = os.GetObject(Of Contacts)(selectedObjectsItem)
                End With
            Next
            ' Commits the new links and any other pending changes of the view's object space.
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same unfiltered Contacts popup, used here for adding contacts to a project row.
    ''' </summary>
    Private Sub aProjectRowsCustomers_AddRowsContacts_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProjectRowsCustomers_AddRowsContacts.CustomizePopupWindowParams
        ' VCode_PopupDialog
        Try
            Dim os As XPObjectSpace
            Dim cs As CollectionSource
            Dim popupView As DevExpress.ExpressApp.View

            os = CType(Application.CreateObjectSpace(), XPObjectSpace)
            cs = New CollectionSource(os, GetType(Contacts))
            popupView = Application.CreateListView("Contacts_ListView", cs, False)

            e.View = popupView
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
        ' VCode_EndPopupDialog
    End Sub

    ''' <summary>
    ''' Creates one ProjectRowsContacts link for each contact picked in the popup, attached to the
    ''' ProjectRows behind the nested list. As in the header version, an empty selection is not
    ''' rejected.
    ''' </summary>
    Private Sub aProjectRowsCustomers_AddRowsContacts_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProjectRowsCustomers_AddRowsContacts.Execute
        Try
            Dim os As XPObjectSpace
            Dim masterObject As ProjectRows

            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            masterObject = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectRows)

            If (masterObject Is Nothing) Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            For Each selectedObjectsItem As Contacts In e.PopupWindow.View.SelectedObjects
                Dim database As New ProjectRowsContacts(os.Session)
                With database
                    ' The project row is assigned as read from the nested list's collection
                    ' source. Only the contact is translated into os with GetObject.
                    .ProjectRows = masterObject
                    .Contacts = os.GetObject(Of Contacts)(selectedObjectsItem)
                End With
            Next
            ' Saves the new links along with every other pending change in the view's object
            ' space.
            os.CommitChanges()

        Catch ex As Exception
            ' Errors are reported in a message box with a fixed caption and are not rethrown.
            ' Links created before the failure remain as unsaved changes in the object space.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub


End Class
