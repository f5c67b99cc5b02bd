' Adds HRPerson and User actions to the views that use this controller: creating missing
' UniqueObjects records, cloning one HRPersonTasks row on a repeating schedule, and merging
' deleted users or persons into live ones. OnActivated sets up the view first. It hides the
' UniqueObjects action from everyone except SysAdmin. It also makes the two "_Deleted" list views
' show soft-deleted records, and those are the records the merge actions start from. The clone and
' merge actions report progress through the InitWork, DoWork and FinalWork events: InitWork first
' with the item count, DoWork once per item, and FinalWork at the end.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports System.Reflection

Partial Public Class HRPerson_VC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' InitializeComponent fills components, so RegisterActions has to run after it.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If SecuritySystem.CurrentUserName <> "SysAdmin" Then
            ' The empty key is the only Active item this code sets for the action, so the action
            ' stays hidden for the whole activation.
            Me.Frame.GetController(Of HRPerson_VC).aCreateUniqeObjects.Active.SetItemValue("", False)
        End If
        ' Each link from ListView to CollectionSource to ProxyCollection to XPCollection is tested
        ' before the cast. Views of any other shape, or with any other Id, are left as they are.
        If Me.View.Id = "User_ListView_Deleted" AndAlso TypeOf Me.View Is ListView AndAlso TryCast(Me.View, ListView).CollectionSource IsNot Nothing AndAlso TryCast(Me.View, ListView).CollectionSource.Collection IsNot Nothing AndAlso TypeOf TryCast(Me.View, ListView).CollectionSource.Collection Is ProxyCollection AndAlso TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection IsNot Nothing AndAlso TypeOf TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection Is XPCollection Then
            ' SelectDeleted makes the XPCollection load soft-deleted records too, which a normal
            ' query leaves out.
            TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection, XPCollection).SelectDeleted = True
        End If
        If Me.View.Id = "HRPerson_ListView_Deleted" AndAlso TypeOf Me.View Is ListView AndAlso TryCast(Me.View, ListView).CollectionSource IsNot Nothing AndAlso TryCast(Me.View, ListView).CollectionSource.Collection IsNot Nothing AndAlso TypeOf TryCast(Me.View, ListView).CollectionSource.Collection Is ProxyCollection AndAlso TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection IsNot Nothing AndAlso TypeOf TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection Is XPCollection Then
            TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection, XPCollection).SelectDeleted = True
        End If
    End Sub
    Private Sub aCreateUniqeObjects_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateUniqeObjects.Execute
        Dim mObjectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim mUniqueObjects As UniqueObjects
        ' A separate UnitOfWork on the same data layer saves the new records apart from the view's
        ' object space, with one commit for the whole selection.
        Using mUow As New UnitOfWork(mObjectSpace.Session.DataLayer)
        For Each mHRPerson As HRPerson In Me.View.SelectedObjects
            ' Each person is loaded again by Oid into the unit of work. A person who already has
            ' UniqueObjects is skipped, so running the action again creates no duplicates.
            If mUow.GetObjectByKey(Of HRPerson)(mHRPerson.Oid).UniqueObjects Is Nothing Then
                mUniqueObjects = New UniqueObjects(mUow)
                mUniqueObjects.Name = mHRPerson.FullName
                mUniqueObjects.HRPerson = mUow.GetObjectByKey(Of HRPerson)(mHRPerson.Oid)
                ' Both sides of the link are set, so the person points back to its new record.
                mUniqueObjects.HRPerson.UniqueObjects = mUniqueObjects
            End If
        Next mHRPerson
        mUow.CommitChanges()
        End Using
    End Sub
    Private Sub aCloneHRPersonTasks_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCloneHRPersonTasks.CustomizePopupWindowParams
        ' The parameter object lives in a fresh object space, separate from the view's, and is
        ' only read back when the action executes.
        Dim os = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim contractOS = os.CreateObject(Of ContractRowsCloneView)
        ' Defaults for the popup: monthly, on the day behind e1, Monday as the weekday, and one
        ' copy.
        contractOS.DayOfExecution = eDayOfMonth.e1
        contractOS.ActionFrequency = eActionFrequency.eMonthly
        contractOS.DayOfExecutionInWeek = eDayOfWeek.eMonday
        contractOS.ActionCount = 1
        e.View = Application.CreateDetailView(os, "ContractRowsCloneView_DetailView_HRPerson", False, contractOS)
    End Sub

    ''' <summary>
    ''' InitWork passes minimum, step and maximum for a progress display. DoWork then marks one item
    ''' done, and FinalWork closes the run.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
    Private Sub aCloneHRPersonTasks_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCloneHRPersonTasks.Execute
        Dim mObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' mCreated keeps every copy made so far, so the Catch block can delete them if a later
        ' step fails.
        Dim mCreated As New System.Collections.Generic.List(Of HRPersonTasks)
        Try
            ' Only the first selected task is used as the template.
            Dim mHRPersonTasks As HRPersonTasks = TryCast(Me.View.SelectedObjects(0), HRPersonTasks)
            If mHRPersonTasks Is Nothing Then Throw New Exception("*Nincs kiválasztott feladat!")
            Dim mParam As ContractRowsCloneView = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractRowsCloneView)
            If mParam Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            RaiseEvent InitWork(1, 1, mParam.ActionCount)
            ' An ActionCount of zero or less skips the loop, so the commit saves no copies.
            For i As Long = 1 To mParam.ActionCount
                Dim mHRPersonTasksLine As HRPersonTasks = mObjectSpace.CreateObject(Of HRPersonTasks)()
                mCreated.Add(mHRPersonTasksLine)
                mHRPersonTasksLine.AlertPeriod = mHRPersonTasks.AlertPeriod
                mHRPersonTasksLine.AlertPeriodAlias = mHRPersonTasks.AlertPeriodAlias
                mHRPersonTasksLine.AssignedTo = mHRPersonTasks.AssignedTo
                mHRPersonTasksLine.Description = mHRPersonTasks.Description
                mHRPersonTasksLine.HRPerson = mHRPersonTasks.HRPerson
                mHRPersonTasksLine.HRPersonAlias = mHRPersonTasks.HRPersonAlias
                mHRPersonTasksLine.Subject = mHRPersonTasks.Subject
                Dim DueDate As Date = mHRPersonTasks.DueDate
                Dim mDate As Date
                Dim mPlusDay As Long
                If mParam.ActionFrequency = eActionFrequency.eDaily Then
                    ' Daily copies fall i days after the template's due date.
                    mDate = DateAdd(DateInterval.Day, i, DueDate)
                End If
                If mParam.ActionFrequency = eActionFrequency.eMonthly Then
                    If mParam.DayOfExecution = eDayOfMonth.eLastDay Then
                        ' Going i+1 months ahead and then back one day from that month's first
                        ' gives the last day of month i. For example, a January due date with i =
                        ' 1 moves to March, then the 1st of March minus one day is the last day of
                        ' February.
                        mDate = DateAdd(DateInterval.Month, i + 1, DueDate)
                        mDate = DateAdd(DateInterval.Day, -1, CDate(DateAndTime.Year(mDate) & "/" & DateAndTime.Month(mDate) & "/" & "01"))
                    Else
                        mDate = DateAdd(DateInterval.Month, i, DueDate)
                        ' The enum's numeric value is used as the day. The string is converted to
                        ' Date using the current culture. A day past the month's end is limited to
                        ' the month's last day.
                        mDate = DateAndTime.Year(mDate) & "/" & DateAndTime.Month(mDate) & "/" & Math.Min(CType(mParam.DayOfExecution, Integer), Date.DaysInMonth(DateAndTime.Year(mDate), DateAndTime.Month(mDate)))
                    End If
                End If
                If mParam.ActionFrequency = eActionFrequency.eWeekly Then
                    ' The offset is the chosen weekday value minus the due date's Weekday number
                    ' (Sunday = 1), plus one. For a Wednesday due date (4) and a value of 1, the
                    ' offset is 1 - 4 + 1 = -2, so the copy moves back from Wednesday to Monday.
                    mPlusDay = CType(mParam.DayOfExecutionInWeek - DatePart(DateInterval.Weekday, DueDate), VariantType)
                    mPlusDay += 1
                    ' The copy first moves i whole weeks ahead and then takes the weekday offset,
                    ' so every copy lands on the same weekday.
                    mDate = DateAdd(DateInterval.WeekOfYear, i, DueDate)
                    mDate = DateAdd(DateInterval.Day, mPlusDay, mDate)
                End If
                If mParam.ActionFrequency = eActionFrequency.eTwoWeekly Then
                    mPlusDay = CType(mParam.DayOfExecutionInWeek - DatePart(DateInterval.Weekday, DueDate), VariantType)
                    mPlusDay += 1
                    ' Same as the weekly case, but with 2·i weeks between the template and copy i.
                    mDate = DateAdd(DateInterval.WeekOfYear, i * 2, DueDate)
                    mDate = DateAdd(DateInterval.Day, mPlusDay, mDate)
                End If
                If mParam.ActionFrequency = eActionFrequency.eQuarter Then
                    ' Adds i quarters (3·i months), then sets the day as in the monthly branch,
                    ' limited to the month's length.
                    mDate = DateAdd(DateInterval.Quarter, i, DueDate)
                    mDate = DateAndTime.Year(mDate) & "/" & DateAndTime.Month(mDate) & "/" & Math.Min(CType(mParam.DayOfExecution, Integer), Date.DaysInMonth(DateAndTime.Year(mDate), DateAndTime.Month(mDate)))
                End If
                If mParam.ActionFrequency = eActionFrequency.eYear Then
                    ' Adds i years and keeps the month. A day of 31 in February becomes 28 or 29.
                    mDate = DateAdd(DateInterval.Year, i, DueDate)
                    mDate = DateAndTime.Year(mDate) & "/" & DateAndTime.Month(mDate) & "/" & Math.Min(CType(mParam.DayOfExecution, Integer), Date.DaysInMonth(DateAndTime.Year(mDate), DateAndTime.Month(mDate)))
                End If
                ' If the frequency matches none of the branches, mDate gets no new value in this
                ' iteration.
                mHRPersonTasksLine.DueDate = mDate
                RaiseEvent DoWork()
            Next i
            ' One commit saves all copies together, and only after every due date has been
            ' computed.
            mObjectSpace.CommitChanges()
        Catch ex As System.Exception
            ' On failure, the copies made so far are deleted from the object space, so partial
            ' clones are not left pending.
            If mCreated.Count > 0 Then mObjectSpace.Delete(mCreated)
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' FinalWork is raised on success and on failure alike, so a progress display opened by
            ' InitWork is always closed.
            RaiseEvent FinalWork()
        End Try
    End Sub
    Private Sub aMergeUsers_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aMergeUsers.Execute
        Try
            ' Persistence validation is off during the merge, so validation rules do not block the
            ' commit of repointed objects. The Finally block turns it back on.
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
            ' The work runs in a fresh object space, which is disposed without saving if an
            ' exception skips CommitChanges.
            Using mObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim mUser As User
            For Each mDelUser As User In Me.View.SelectedObjects
                ' XPO queries leave out deleted records by default, so a deleted user is matched
                ' to a live user with the same UserName.
                mUser = mObjectSpace.FindObject(Of User)(CriteriaOperator.Parse("UserName=?", mDelUser.UserName))
                If Not mUser Is Nothing Then
                    ' CollectReferencingObjects is called once here for the progress maximum and
                    ' again for the loop.
                    RaiseEvent InitWork(1, 1, mObjectSpace.Session.CollectReferencingObjects(mObjectSpace.GetObjectByKey(Of User)(mDelUser.Oid)).Count)
                    For Each mObject In mObjectSpace.Session.CollectReferencingObjects(mObjectSpace.GetObjectByKey(Of User)(mDelUser.Oid))
                        RaiseEvent DoWork()
                        Try
                            For Each prop As PropertyInfo In mObject.GetType.GetProperties
                                ' Matching is by simple type name. Only a property whose type is
                                ' called User and that holds the deleted user is repointed.
                                If prop.PropertyType.Name = "User" AndAlso prop.GetValue(mObject, Nothing) Is mObjectSpace.GetObjectByKey(Of User)(mDelUser.Oid) Then
                                    ' The replacement is fetched in the same object space, so the
                                    ' new reference belongs to the same session as mObject.
                                    prop.SetValue(mObject, mObjectSpace.GetObjectByKey(Of User)(mUser.Oid), Nothing)
                                End If
                            Next
                        Catch ex As Exception
                            ' A failure on any property ends the whole merge in the outer Catch.
                            ' CommitChanges is never reached, so nothing is saved.
                            Throw New Exception(ex.Message)
                        End Try
                    Next
                    ' Progress runs once per matched user: InitWork, a DoWork for each referencing
                    ' object, then FinalWork.
                    RaiseEvent FinalWork()
                End If
            Next
            ' Changes for all selected users are saved together in one commit.
            mObjectSpace.CommitChanges()
            End Using
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
        End Try
    End Sub
    Private Sub aMergeHRPerson_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aMergeHRPerson.Execute
        Try
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
            Using mObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim mHRPerson As HRPerson
            For Each mDelHRPerson As HRPerson In Me.View.SelectedObjects
                ' The live person is found through the name of the linked User. A selected person
                ' without a User makes this line throw, and the outer Catch shows the message.
                mHRPerson = mObjectSpace.FindObject(Of HRPerson)(CriteriaOperator.Parse("User.UserName=?", mDelHRPerson.User.UserName))
                If Not mHRPerson Is Nothing Then
                    ' Counts the objects that reference the selected person, as in the user merge.
                    RaiseEvent InitWork(1, 1, mObjectSpace.Session.CollectReferencingObjects(mObjectSpace.GetObjectByKey(Of HRPerson)(mDelHRPerson.Oid)).Count)
                    For Each mObject In mObjectSpace.Session.CollectReferencingObjects(mObjectSpace.GetObjectByKey(Of HRPerson)(mDelHRPerson.Oid))
                        RaiseEvent DoWork()
                        Try
                            For Each prop As PropertyInfo In mObject.GetType.GetProperties
                                ' Any property whose type is named HRPerson and that holds the
                                ' deleted person is repointed to the live person.
                                If prop.PropertyType.Name = "HRPerson" AndAlso prop.GetValue(mObject, Nothing) Is mObjectSpace.GetObjectByKey(Of HRPerson)(mDelHRPerson.Oid) Then
                                    ' The live person is loaded by Oid in the same object space
                                    ' before being assigned.
                                    prop.SetValue(mObject, mObjectSpace.GetObjectByKey(Of HRPerson)(mHRPerson.Oid), Nothing)
                                End If
                            Next
                        Catch ex As Exception
                            Throw New Exception(ex.Message)
                        End Try
                    Next
                    RaiseEvent FinalWork()
                End If
            Next
            ' Nothing is saved unless every selected person has been processed without an
            ' exception.
            mObjectSpace.CommitChanges()
            End Using
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
        End Try

    End Sub

End Class
