' Runs a popup action that assigns work-time percentages between HRPerson and CostHolder objects
' for one date period, stored as HRPersonCostHolder records. CustomizePopupWindowParams builds a
' SetHRPersonToCostHolder object in a fresh object space, picks Mode 1 when the host list is
' nested under an HRPerson and Mode 0 under a CostHolder, and pre-fills the period. Execute then
' reads the popup's nested list, checks each affected employee's period against their existing
' periods, validates the percentages, and creates or updates records in the host view's object
' space before a single commit. OnActivated and OnDeactivated switch off default row processing in
' the two popup list views.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports System.Collections.Generic
Imports System.Linq
Partial Public Class CostHolderVC
    Inherits DevExpress.ExpressApp.ViewController
    Public Sub New()
        InitializeComponent()
        ' Registers the designer-created actions, including aSetCostHolderToHRPerson, whose event
        ' handlers are wired below through Handles clauses.
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If View.Id = "SetHRPersonToCostHolder_SetHRPersonToCostHolderCostHolder_ListView" Or View.Id = "SetHRPersonToCostHolder_SetHRPersonToCostHolderHRPerson_ListView" Then
            ' ListViewProcessCurrentObjectController opens the current row on double-click or
            ' Enter, so deactivating it keeps rows in these two popup list views from navigating
            ' away while percentages are edited.
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "SetHRPersonToCostHolder_SetHRPersonToCostHolderCostHolder_ListView" Or View.Id = "SetHRPersonToCostHolder_SetHRPersonToCostHolderHRPerson_ListView" Then
            ' Removes the same deactivation reason that OnActivated added, so the controller works
            ' again in whatever view the frame shows next.
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
        End If
    End Sub
    Private Sub aSetCostHolderToHRPerson_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSetCostHolderToHRPerson.CustomizePopupWindowParams
        ' The popup gets its own object space, so the helper object and the objects pulled into it
        ' stay apart from the host view's object space until Execute copies values across.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim o As SetHRPersonToCostHolder = os.CreateObject(Of SetHRPersonToCostHolder)()
        ' The host list is nested in a master detail view; TryCast leaves exactly one of these two
        ' variables set, depending on whether the master is a CostHolder or an HRPerson.
        Dim SelectedCostHolder As CostHolder = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, CostHolder)
        Dim SelectedHRPerson As HRPerson = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, HRPerson)
        ' The HRPerson branch is checked first and gives Mode 1, where one employee is split
        ' across cost holders; Mode 0 is the reverse, one cost holder shared among employees.
        If Not SelectedHRPerson Is Nothing Then
            o.Mode = 1
            o.HRPerson = os.GetObject(Of HRPerson)(SelectedHRPerson)
            ' With no row selected the period defaults to the whole calendar year of the time
            ' returned by GetSQLTime; otherwise the selected record's period is copied so it can
            ' be edited again.
            If View.CurrentObject Is Nothing Then
                o.DateFrom = FirstDayOfYear(GetSQLTime(os.Session))
                o.DateTo = LastDayOfYear(GetSQLTime(os.Session))
            Else
                o.DateFrom = (TryCast(View.CurrentObject, HRPersonCostHolder)).DateFrom
                o.DateTo = (TryCast(View.CurrentObject, HRPersonCostHolder)).DateTo
            End If
            e.View = Application.CreateDetailView(os, "SetHRPersonToCostHolder_DetailView", False, o)
        ElseIf Not SelectedCostHolder Is Nothing Then
            o.Mode = 0
            o.CostHolder = os.GetObject(Of CostHolder)(SelectedCostHolder)
            If View.CurrentObject Is Nothing Then
                o.DateFrom = FirstDayOfYear(GetSQLTime(os.Session))
                o.DateTo = LastDayOfYear(GetSQLTime(os.Session))
            Else
                o.DateFrom = (TryCast(View.CurrentObject, HRPersonCostHolder)).DateFrom
                o.DateTo = (TryCast(View.CurrentObject, HRPersonCostHolder)).DateTo
            End If
            e.View = Application.CreateDetailView(os, "SetHRPersonToCostHolder_DetailView", False, o)
        End If
    End Sub

    Private Sub aSetCostHolderToHRPerson_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSetCostHolderToHRPerson.Execute
        Dim Object_CurrentObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The popup detail view shows the single SetHRPersonToCostHolder created in
        ' CustomizePopupWindowParams, so its first selected object is that instance.
        Dim Object_CurrentSetHRPersonToCostHolder As SetHRPersonToCostHolder = TryCast(e.PopupWindow.View.SelectedObjects(0), SetHRPersonToCostHolder)
        Dim Object_CurrentHRPersonCostHolder As HRPersonCostHolder
        Dim Object_HRPersonCostHolders As XPCollection(Of HRPersonCostHolder)
        ' Shared by both modes; the Mode 0 branch resets it for each employee while Mode 1 sums
        ' once over all cost holders.
        Dim WorkPercentSum As Double = 0
        Dim Valid As Boolean = False
        Dim LastDateTo As Date
        Dim NewEndDate As Date
        Dim CheckedHRPersons As New List(Of HRPerson)

        ' In Mode 0 every employee given a percentage in the popup has their own periods checked.
        If Object_CurrentSetHRPersonToCostHolder.Mode = 0 Then
            ' The collection items are late-bound, so WorkPercent and HRPerson are resolved at run
            ' time; only employees given a positive percentage have their period checked.
            For Each ListedHRPersonCostHolder In DirectCast(DirectCast(e.PopupWindow.View, DevExpress.ExpressApp.DetailView).FindItem("SetHRPersonToCostHolderHRPerson"), ListPropertyEditor).ListView.CollectionSource.Collection
                If ListedHRPersonCostHolder.WorkPercent > 0 Then CheckedHRPersons.Add(ListedHRPersonCostHolder.HRPerson)
            Next
        Else
            CheckedHRPersons.Add(Object_CurrentSetHRPersonToCostHolder.HRPerson)
        End If
        For Each CheckedHRPerson As HRPerson In CheckedHRPersons
        Valid = False
        ' Reset for every employee so one person's periods never decide the check for the next.
        LastDateTo = Nothing

        ' Grouping by DateFrom and DateTo returns each distinct period once for this employee,
        ' ignoring zero-percent records, sorted so the last row is the latest period.
        Dim DatumIntervallumok = From s In New XPQuery(Of HRPersonCostHolder)(Object_CurrentObjectSpace.Session) Where s.HRPerson.Oid = CheckedHRPerson.Oid And s.WorkPercent > 0 Group By s.DateFrom, s.DateTo Into g = Group Order By DateFrom, DateTo Select DateFrom, DateTo

        For Each datum In DatumIntervallumok
            ' An exact match means the popup edits an existing period, which is always allowed.
            If datum.DateFrom = Object_CurrentSetHRPersonToCostHolder.DateFrom And datum.DateTo = Object_CurrentSetHRPersonToCostHolder.DateTo Then
                Valid = True
                Exit For
            End If
            ' Only reached for non-matching periods, so when no match is found this holds the
            ' DateTo of the last period in sort order.
            LastDateTo = datum.DateTo
        Next datum

        ' Count runs the deferred query again; an employee with no positive-percent periods may
        ' start a period on any date.
        If DatumIntervallumok.Count = 0 Then
            Valid = True
        End If

        REM ########## Ha az időszakok közül nincs ilyen végdátummal rendelkező időszak#######
        If Valid = False Then
            NewEndDate = LastDateTo.Date
            ' A new period must start exactly one day after the last one ends, for example a
            ' period ending on 31 March allows only a DateFrom of 1 April; any gap or overlap
            ' throws and nothing is saved.
            If Not DateDiff(DateInterval.Day, NewEndDate, Object_CurrentSetHRPersonToCostHolder.DateFrom.Date) = 1 Then
                Throw New UserFriendlyException("A beállított dátumoknak meg kell egyezniük egy már létező időszak dátumaival, vagy folytonosan kell követniük az utolsó időszakot!")
            End If
        End If

        Next CheckedHRPerson

        REM #######KÖLTSÉGHELY BEÁLLÍTÁS############################################################
        If Object_CurrentSetHRPersonToCostHolder.Mode = 1 Then
            ' In Mode 1 each cost holder row holds the share of the one employee's time for the
            ' chosen period.
            Dim ewLVProperty As ListPropertyEditor = DirectCast(DirectCast(e.PopupWindow.View, DevExpress.ExpressApp.DetailView).FindItem("SetHRPersonToCostHolderCostHolder"), ListPropertyEditor)
            REM ##############ÖSSZEADJUK A MUNKAIDŐ-ARÁNYOKAT###################################
            For Each NewHRPersonCostHolder In ewLVProperty.ListView.CollectionSource.Collection
                If NewHRPersonCostHolder.WorkPercent < 0 Or NewHRPersonCostHolder.WorkPercent > 100 Then
                    Throw New UserFriendlyException("Az beállított százalékos érték nem lehet nagyobb 100-nál és nem lehet negatív!")
                End If
                WorkPercentSum += NewHRPersonCostHolder.WorkPercent
            Next
            ' The shares must add up to exactly 100, for example 60 plus 40 passes while 60 plus
            ' 30 throws before any record is touched.
            If Not WorkPercentSum = 100 Then
                Throw New UserFriendlyException("A beállított százalékos értékek összege csak 100 lehet!")
            End If
            REM ######HA MEGVAN A 100%, AKKOR BEÁLLITJA A KÖLTSÉGHELYEKET. ####################
            For Each NewHRPersonCostHolder In ewLVProperty.ListView.CollectionSource.Collection
                ' Looks for this employee's existing record for the same cost holder and exactly
                ' the same period.
                Object_CurrentHRPersonCostHolder = Object_CurrentObjectSpace.FindObject(Of HRPersonCostHolder)(DevExpress.Data.Filtering.CriteriaOperator.Parse("CostHolder.Oid=? And HRPerson.Oid=? And DateFrom=? And DateTo=?", NewHRPersonCostHolder.CostHolder.Oid, Object_CurrentSetHRPersonToCostHolder.HRPerson.Oid, Object_CurrentSetHRPersonToCostHolder.DateFrom, Object_CurrentSetHRPersonToCostHolder.DateTo))
                If Object_CurrentHRPersonCostHolder Is Nothing Then
                    ' Zero-percent rows create nothing, and referenced objects are fetched by key
                    ' so the new record only points to objects of the host view's object space.
                    If NewHRPersonCostHolder.WorkPercent > 0 Then
                        Object_CurrentHRPersonCostHolder = Object_CurrentObjectSpace.CreateObject(Of HRPersonCostHolder)()
                        Object_CurrentHRPersonCostHolder.CostHolder = Object_CurrentObjectSpace.GetObjectByKey(Of CostHolder)(NewHRPersonCostHolder.CostHolder.Oid)
                        Object_CurrentHRPersonCostHolder.HRPerson = Object_CurrentObjectSpace.GetObjectByKey(Of HRPerson)(Object_CurrentSetHRPersonToCostHolder.HRPerson.Oid)
                        Object_CurrentHRPersonCostHolder.DateFrom = Object_CurrentSetHRPersonToCostHolder.DateFrom
                        Object_CurrentHRPersonCostHolder.DateTo = Object_CurrentSetHRPersonToCostHolder.DateTo
                        Object_CurrentHRPersonCostHolder.WorkPercent = NewHRPersonCostHolder.WorkPercent
                    End If
                Else
                    ' An existing record accepts zero here, so a cost holder can be set to 0
                    ' percent without deleting the record.
                    If NewHRPersonCostHolder.WorkPercent >= 0 Then
                        Object_CurrentHRPersonCostHolder.WorkPercent = NewHRPersonCostHolder.WorkPercent
                    End If
                End If
            Next
            Object_CurrentObjectSpace.CommitChanges()
        End If
        REM #######DOLGOZÓ BEÁLLÍTÁS#############################################################
        If Object_CurrentSetHRPersonToCostHolder.Mode = 0 Then
            Dim ewLVProperty As ListPropertyEditor = DirectCast(DirectCast(e.PopupWindow.View, DevExpress.ExpressApp.DetailView).FindItem("SetHRPersonToCostHolderHRPerson"), ListPropertyEditor)
            REM ##############ÖSSZEADJUK A MUNKAIDŐ-ARÁNYOKAT###########################################################################
            For Each NewHRPersonCostHolder In ewLVProperty.ListView.CollectionSource.Collection
                ' In Mode 0 the 100 percent rule is checked per employee across all of their cost
                ' holders in the same period.
                WorkPercentSum = 0
                If NewHRPersonCostHolder.WorkPercent < 0 Or NewHRPersonCostHolder.WorkPercent > 100 Then
                    Throw New UserFriendlyException("Az beállított százalékos érték nem lehet nagyobb 100-nál és nem lehet negatív!")
                End If
                Object_HRPersonCostHolders = New XPCollection(Of HRPersonCostHolder)(Object_CurrentObjectSpace.Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("HRPerson.Oid=? And DateFrom=? And DateTo=?", NewHRPersonCostHolder.HRPerson.Oid, Object_CurrentSetHRPersonToCostHolder.DateFrom, Object_CurrentSetHRPersonToCostHolder.DateTo))
                For Each ComparedHRPersonCostHolder In Object_HRPersonCostHolders
                    ' For the cost holder being edited, the popup value replaces the stored one;
                    ' other cost holders keep their stored percentages.
                    If ComparedHRPersonCostHolder.CostHolder.Oid = Object_CurrentSetHRPersonToCostHolder.CostHolder.Oid Then
                        WorkPercentSum = WorkPercentSum + NewHRPersonCostHolder.WorkPercent
                    Else
                        WorkPercentSum = WorkPercentSum + ComparedHRPersonCostHolder.WorkPercent
                    End If
                Next ComparedHRPersonCostHolder
                ' If the employee has no record yet for this cost holder, the popup value is added
                ' on top, for example a stored 70 on another cost holder plus 30 here gives 100
                ' and passes, while 20 gives 90 and throws.
                If Not Object_HRPersonCostHolders.Any(Function(c) c.CostHolder.Oid = Object_CurrentSetHRPersonToCostHolder.CostHolder.Oid) Then
                    WorkPercentSum = WorkPercentSum + NewHRPersonCostHolder.WorkPercent
                End If
                ' A total of 0 is also accepted, so employees left at zero with no other
                ' allocation in the period pass.
                If Not WorkPercentSum = 100 And Not WorkPercentSum = 0 Then
                    Dim HRPerson As String = NewHRPersonCostHolder.HRPerson.displayname
                    Throw New UserFriendlyException("A következő munkavállaló foglaltsága nagyobb 100 százaléknál: " & HRPerson)
                End If
            Next NewHRPersonCostHolder
            REM ######HA MEGVAN 100%,AKKOR BEÁLLITJA A KÖLTSÉGHELYEKET.################################################
            For Each NewHRPersonCostHolder In ewLVProperty.ListView.CollectionSource.Collection
                Object_CurrentHRPersonCostHolder = Object_CurrentObjectSpace.FindObject(Of HRPersonCostHolder)(DevExpress.Data.Filtering.CriteriaOperator.Parse("CostHolder.Oid=? And HRPerson.Oid=? And DateFrom=? And DateTo=?", Object_CurrentSetHRPersonToCostHolder.CostHolder.Oid, NewHRPersonCostHolder.HRPerson.Oid, Object_CurrentSetHRPersonToCostHolder.DateFrom, Object_CurrentSetHRPersonToCostHolder.DateTo))
                If Object_CurrentHRPersonCostHolder Is Nothing Then
                    If NewHRPersonCostHolder.WorkPercent > 0 Then
                        Object_CurrentHRPersonCostHolder = Object_CurrentObjectSpace.CreateObject(Of HRPersonCostHolder)()
                        Object_CurrentHRPersonCostHolder.CostHolder = Object_CurrentObjectSpace.GetObjectByKey(Of CostHolder)(Object_CurrentSetHRPersonToCostHolder.CostHolder.Oid)
                        Object_CurrentHRPersonCostHolder.HRPerson = Object_CurrentObjectSpace.GetObjectByKey(Of HRPerson)(NewHRPersonCostHolder.HRPerson.Oid)
                        Object_CurrentHRPersonCostHolder.DateFrom = Object_CurrentSetHRPersonToCostHolder.DateFrom
                        Object_CurrentHRPersonCostHolder.DateTo = Object_CurrentSetHRPersonToCostHolder.DateTo
                        Object_CurrentHRPersonCostHolder.WorkPercent = NewHRPersonCostHolder.WorkPercent
                    End If
                Else
                    ' Unlike Mode 1, an existing record is only updated for a positive value, so
                    ' entering 0 leaves the stored percentage unchanged.
                    If NewHRPersonCostHolder.WorkPercent > 0 Then
                        Object_CurrentHRPersonCostHolder.WorkPercent = NewHRPersonCostHolder.WorkPercent
                    End If
                End If
            Next NewHRPersonCostHolder
            ' All records for every listed employee are written in one commit, only after every
            ' check above has passed.
            Object_CurrentObjectSpace.CommitChanges()
        End If
    End Sub
End Class
