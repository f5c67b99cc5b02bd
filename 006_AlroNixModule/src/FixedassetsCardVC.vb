' Builds and maintains the depreciation plan rows of fixed asset cards from the actions of an XAF
' view controller. Activation writes an activation row that holds the gross value. It then adds
' one row per month, quarter or year, each charged pro rata and carried through a running netto
' balance that stops at the salvage value for accounting and at zero for tax. Termination cuts the
' plan at a chosen date, and its reversal deletes the two rows this adds and rebuilds the periodic
' rows from the same start. The year-opening action extends yearly plans of all active cards to a
' target year, after an accept check on that year. Each helper that changes rows commits the
' object space it is given.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

Partial Public Class FixedassetsCardVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    Public Sub New()
        InitializeComponent()

        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' The accept handler is attached only when this controller runs on the year-opening popup's
    ''' own detail view. That is why FixedAssetsCard_OpenYear_PopUp_AcceptAction_Executing can read
    ''' the popup object as View.SelectedObjects(0).
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If View.Id = "FixedAssetsCard_OpenYear_PopUp_DetailView" Then
            ' Hooking Executing rather than Execute lets the handler set e.Cancel before the
            ' accept runs. A cancelled accept never reaches aFixedAssetsCard_OpenYear_Execute.
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf FixedAssetsCard_OpenYear_PopUp_AcceptAction_Executing
        End If
    End Sub

    ''' <summary>
    ''' For each selected card whose IsActivated is set, this calls Activate_FixedAssets, which
    ''' throws when the card already has plan rows. The message then goes to the box in the Catch,
    ''' and the remaining cards and the close step are skipped.
    ''' </summary>
    Private Sub aFinalize_FixedAssetsCard_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalize_FixedAssetsCard.Execute

        Try
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            For Each _FixedAssetsCard As FixedAssetsCard In View.SelectedObjects
                If _FixedAssetsCard.IsActivated Then Activate_FixedAssets(_ObjectSpace, _FixedAssetsCard)
            Next

            ' Find the current DetailView 
            If TypeOf View Is DevExpress.ExpressApp.DetailView Then
                ' The view is closed only after every selected card went through without an
                ' exception, and only when it is a detail view; a list view stays open.
                View.Close()
            End If

        Catch ex As Exception
            ' The exception is shown with a fixed caption and not rethrown. Cards that were
            ' committed before the failing one keep their changes, because Activate_FixedAssets
            ' commits per card.
            MsgBox(ex.Message, , "Hiba!")
        End Try

    End Sub

    Private Sub aFixedAssetsCard_ReActivate_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aFixedAssetsCard_ReActivate.CustomizePopupWindowParams
        ' The popup object lives in a new object space, apart from the view's. Cancelling the
        ' dialog therefore leaves the card's object space untouched.
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim obj As FixedAssetsReactivationPopup = _ObjectSpace.CreateObject(Of FixedAssetsReactivationPopup)()
        ' DateExecution is prefilled with the time GeneralFunction.GetSQLTime returns for that
        ' session, so the user starts from that value rather than the local clock.
        obj.DateExecution = GeneralFunction.GetSQLTime(_ObjectSpace.Session)
        e.View = Application.CreateDetailView(_ObjectSpace, "FixedAssetsReactivationPopup_DetailView", False, obj)
    End Sub

    Private Sub aFixedAssetsCard_ReActivate_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aFixedAssetsCard_ReActivate.Execute

    End Sub

    Private Sub aFixedAssetsCard_Terminate_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aFixedAssetsCard_Terminate.CustomizePopupWindowParams
        ' This is the same setup as the reactivation popup. The object the user edits here is what
        ' aFixedAssetsCard_Terminate_Execute reads as e.PopupWindow.View.SelectedObjects(0) once
        ' the popup is accepted.
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim obj As FixedAssetsTerminatePopup = _ObjectSpace.CreateObject(Of FixedAssetsTerminatePopup)()
        obj.DateExecution = GeneralFunction.GetSQLTime(_ObjectSpace.Session)
        e.View = Application.CreateDetailView(_ObjectSpace, "FixedAssetsTerminatePopup_DetailView", False, obj)
    End Sub

    ''' <summary>
    ''' Only the first selected card is processed, whatever else is selected.
    ''' </summary>
    Private Sub aFixedAssetsCard_Terminate_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aFixedAssetsCard_Terminate.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj As FixedAssetsCard = TryCast(View.SelectedObjects(0), FixedAssetsCard)
        ' TryCast gives Nothing when the popup holds an object of another type.
        ' Terminate_FixedAssets then builds no rows but still commits its object space.
        Dim _FixedAssetsTerminatePopup As FixedAssetsTerminatePopup = TryCast(e.PopupWindow.View.SelectedObjects(0), FixedAssetsTerminatePopup)
        If Not obj Is Nothing Then
            ' The card must be activated, not yet terminated and locked (IsEditable false, the
            ' state Activate_FixedAssets leaves it in). Otherwise nothing happens and nothing is
            ' committed.
            If (obj.IsTerminal) = False And obj.IsActivated = True And obj.IsEditable = False Then
                Terminate_FixedAssets(_ObjectSpace, obj, _FixedAssetsTerminatePopup)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This reverses a termination for the first selected card only, and only when IsTerminal is
    ''' set. Terminate_Storno_FixedAssets takes the last two plan rows as the terminate row and the
    ''' partial row, so it relies on that state.
    ''' </summary>
    Private Sub aFixedAssetsCard_Terminate_Storno_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFixedAssetsCard_Terminate_Storno.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj As FixedAssetsCard = TryCast(View.SelectedObjects(0), FixedAssetsCard)
        If Not obj Is Nothing Then
            If obj.IsTerminal Then
                Terminate_Storno_FixedAssets(_ObjectSpace, obj)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cards that are already activated are skipped, so each card reaches Activate_FixedAssets at
    ''' most once per click. Each card is committed inside that call before the next one starts.
    ''' </summary>
    Private Sub aFixedAssetsCard_Activate_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFixedAssetsCard_Activate.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        For Each _FixedAssetsCard As FixedAssetsCard In View.SelectedObjects
            If _FixedAssetsCard.IsActivated = False Then
                Activate_FixedAssets(_ObjectSpace, _FixedAssetsCard)
                ' For a card whose IsNew is false, RegenerateReceivedFromAnotherSystem reshapes
                ' the fresh plan against the card's DateOpen and AmountHUFOpen. It runs after
                ' Activate_FixedAssets has committed, so its query finds the rows just created.
                If Not _FixedAssetsCard.IsNew Then
                    RegenerateReceivedFromAnotherSystem(_ObjectSpace, _FixedAssetsCard)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reversing activation deletes every plan row of each selected activated card. Nothing here
    ''' checks IsTerminal, so a terminated card loses its partial and terminate rows along with the
    ''' rest.
    ''' </summary>
    Private Sub aFixedAssetsCard_Activate_Storno_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFixedAssetsCard_Activate_Storno.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        For Each _FixedAssetsCard As FixedAssetsCard In View.SelectedObjects
            If _FixedAssetsCard.IsActivated Then Activate_Storno_FixedAssets(_ObjectSpace, _FixedAssetsCard)
        Next
    End Sub

    Private Sub aFixedAssetsCard_OpenYear_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aFixedAssetsCard_OpenYear.CustomizePopupWindowParams
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' The popup object is built with the new object space's session. Its TargetYear is what
        ' both the accept check and aFixedAssetsCard_OpenYear_Execute read.
        Dim CurrentObject As New FixedAssetsCard_OpenYear_PopUp(_ObjectSpace.Session)
        e.View = Application.CreateDetailView(_ObjectSpace, "FixedAssetsCard_OpenYear_PopUp_DetailView", False, CurrentObject)
    End Sub

    ''' <summary>
    ''' This runs only after the accept check let the target year through. It works on every card in
    ''' the database that matches the criteria below, not on the selection, and commits the cards
    ''' one at a time.
    ''' </summary>
    Private Sub aFixedAssetsCard_OpenYear_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aFixedAssetsCard_OpenYear.Execute
        Dim _ObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        ' The criteria match the conditions the terminate action checks: activated, not terminated
        ' and locked. Terminated or still editable cards are never extended.
        Dim _FixedAssetsCardCollection As New XPCollection(Of FixedAssetsCard)(_ObjectSpace.Session, CriteriaOperator.Parse("IsTerminal=False AND IsActivated=True AND IsEditable=False"))
        ' CType throws if the popup holds an object of another type, so a wrong popup object stops
        ' the whole run before any card is touched.
        Dim _NewYear As Long = CType(e.PopupWindow.View.SelectedObjects(0), FixedAssetsCard_OpenYear_PopUp).TargetYear

        If _FixedAssetsCardCollection.Count > 0 Then
            For Each _FixedAssetsCard As FixedAssetsCard In _FixedAssetsCardCollection
                ' The card's rows are queried in the view's session, so the new rows are created
                ' in the same session and saved by the commit further down.
                Dim _FixedAssetsCardPlanRowsCollection As New XPCollection(Of FixedAssetsCardPlanRows)(_ObjectSpace.Session, CriteriaOperator.Parse("FixedAssetsCard=?", _FixedAssetsCard))
                If _FixedAssetsCardPlanRowsCollection.Count > 0 Then
                    Dim _FixedAssetsCardPlanRowsCollection_NEW As New ArrayList

                    ' Sorting by RowIndex makes index 0 the activation row and the last index the
                    ' newest plan row. Both positions are read below, so the order has to be set
                    ' before they are used.
                    _FixedAssetsCardPlanRowsCollection.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    ' The newest row gives the start date of the extension, the keys for the
                    ' yearly charge and the balances the new rows continue from.
                    Dim _StartFixedAssetsCardPlanRows As FixedAssetsCardPlanRows = _FixedAssetsCardPlanRowsCollection(_FixedAssetsCardPlanRowsCollection.Count - 1)

                    '' Visszamaradó éév napjainak évhez viszonítása
                    Dim _DecrepationHUFACC As Double = 0
                    Dim _DecrepationHUFTAX As Double = 0

                    ' The extension begins the day after the newest row ends. Example: a newest
                    ' row ending on 31 December of year Y starts the new rows on 1 January of Y +
                    ' 1, and a target of Y + 2 adds two yearly rows.
                    Dim _DateFrom As DateTime = _StartFixedAssetsCardPlanRows.DateTo.AddDays(1)
                    Dim _DateTo As DateTime = New Date(_NewYear, 12, 31)
                    Dim _YearDayBallance As Long = DateDiff(DateInterval.Day, _DateFrom, _DateTo)
                    ' New RowIndex values continue after the newest one, so sorting by RowIndex
                    ' still gives the plan order.
                    Dim _RowIndex As Long = _FixedAssetsCardPlanRowsCollection(_FixedAssetsCardPlanRowsCollection.Count - 1).RowIndex + 1
                    Select Case _FixedAssetsCard.DCPAccounting.FixedAssetsPeriod
                        Case eFixedAssetsPeriod.eMonth

                        Case eFixedAssetsPeriod.eQuarter

                        ' The yearly charge is the gross value on the activation row times the
                        ' newest row's key. Index 0 is used because periodic rows carry BruttoHUF
                        ' 0. Example: 1,200,000 at 20% gives 240,000 a year.
                        Case eFixedAssetsPeriod.eYear
                            '' Éves amortizáció
                            _DecrepationHUFACC = _FixedAssetsCardPlanRowsCollection(0).BruttoHUF * _StartFixedAssetsCardPlanRows.KeyACC / 100
                            _DecrepationHUFTAX = _FixedAssetsCardPlanRowsCollection(0).BruttoHUF * _StartFixedAssetsCardPlanRows.KeyTax / 100

                            ' _cYear drives the loop, one row per calendar year from the start
                            ' year up to and including _NewYear. Do Until tests first, so a target
                            ' year before the start year adds no rows.
                            Dim _cYear As Long = _DateFrom.Year
                            Dim _BegDate As Date = _DateFrom
                            Dim _EndDate As New Date(_cYear + 1, 1, 1)
                            _EndDate = _EndDate.AddDays(-1)

                            Do Until _cYear > _NewYear
                                Dim _newRow As New FixedAssetsCardPlanRows(_ObjectSpace.Session)
                                With _newRow
                                    .FixedAssetsCard = _FixedAssetsCard
                                    .RowIndex = _RowIndex
                                    .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                                    .DateFrom = _BegDate
                                    .DateTo = _EndDate
                                    ' The day count includes both ends, so a row from 1 January to
                                    ' 31 December counts 365 or 366 days.
                                    .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                                    .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                                    .KeyACC = _FixedAssetsCard.DCPAccounting.DecrepationPercent
                                    .KeyTax = _FixedAssetsCard.DCPTax.DecrepationPercent
                                    .SalvageHUF = _FixedAssetsCard.AmountHUFSalvage
                                End With
                                _RowIndex += 1
                                _cYear += 1
                                ' Each following row begins the day after the previous row ends
                                ' and runs to 31 December of its own year.
                                _BegDate = _EndDate.AddDays(1)
                                _EndDate = New Date(_BegDate.Year + 1, 1, 1)
                                _EndDate = _EndDate.AddDays(-1)

                                ' The list keeps creation order for the balance pass. The rows
                                ' themselves are saved because they were created in the session,
                                ' not because they are in this list.
                                _FixedAssetsCardPlanRowsCollection_NEW.Add(_newRow)
                            Loop

                            ' The running balances start from the newest existing row, so the new
                            ' rows continue its netto values instead of starting again from the
                            ' gross value.
                            Dim _BallanceNettoHUFACC As Double = _StartFixedAssetsCardPlanRows.NettoHUFBallanceACC
                            Dim _BallanceNettoHUFTAX As Double = _StartFixedAssetsCardPlanRows.NettoHUFBallanceTAX
                            Dim _BallanceBruttoHUF As Double = _StartFixedAssetsCardPlanRows.BruttoHUFBallance
                            For i As Integer = 0 To _FixedAssetsCardPlanRowsCollection_NEW.Count - 1
                                Dim _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(i), FixedAssetsCardPlanRows)
                                With _FixedAssetsCardPlanRows
                                    ' With DateTo on 31 December this divisor is the full year
                                    ' length, so a full-year row gets the whole yearly charge:
                                    ' 240,000 * 365 / 365 = 240,000.
                                    Dim _YearDayCount As Long = DateDiff(DateInterval.Day, New Date(.DateFrom.Year, 1, 1), .DateTo) + 1
                                    .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                                    .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                                    ' The daily rate is kept to two decimals: 240,000 over 365
                                    ' days gives 657.53.
                                    .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                                    .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                                    '' ACC
                                    If _BallanceNettoHUFACC <> 0 Then
                                        ' The accounting netto may not fall below the salvage
                                        ' value. Example: a running balance of 250,000 and a
                                        ' charge of 240,000 with salvage 20,000 would leave
                                        ' 10,000, so the charge becomes 230,000 and netto stays at
                                        ' 20,000.
                                        If _BallanceNettoHUFACC - .DecrepationHUFACC <= .SalvageHUF Then
                                            .DecrepationHUFACC = _BallanceNettoHUFACC - .SalvageHUF
                                            .NettoHUFBallanceACC = .SalvageHUF
                                            ' Setting the running balance to zero marks the
                                            ' accounting side as finished, so every later row
                                            ' takes the Else branch.
                                            _BallanceNettoHUFACC = 0
                                            .DayCountACC = Math.Round(.NettoHUFBallanceACC / .DayDecrepationACC)
                                        Else
                                            .NettoHUFBallanceACC = _BallanceNettoHUFACC - .DecrepationHUFACC
                                        End If
                                    Else
                                        ' A finished row shows the salvage value as accounting
                                        ' netto, with zero charge, daily rate and days.
                                        .NettoHUFBallanceACC = .SalvageHUF
                                        .DayDecrepationACC = 0
                                        .DecrepationHUFACC = 0
                                        .DayCountACC = 0
                                    End If
                                    '' TAX
                                    If _BallanceNettoHUFTAX <> 0 Then
                                        ' Tax depreciation runs down to zero, not to the salvage
                                        ' value. Example: a running tax balance of 100,000 against
                                        ' a charge of 240,000 gives a charge of 100,000 and netto
                                        ' 0.
                                        If _BallanceNettoHUFTAX - .DecrepationHUFTAX <= 0 Then
                                            .DecrepationHUFTAX = _BallanceNettoHUFTAX
                                            .NettoHUFBallanceTAX = 0
                                            _BallanceNettoHUFTAX = 0
                                            .DayCountTAX = Math.Round(.DecrepationHUFTAX / .DayDecrepationTAX)
                                        Else
                                            .NettoHUFBallanceTAX = _BallanceNettoHUFTAX - .DecrepationHUFTAX
                                        End If
                                    Else
                                        ' Once the tax side is finished, later rows show zero tax
                                        ' netto and no tax charge.
                                        .NettoHUFBallanceTAX = 0
                                        .DayDecrepationTAX = 0
                                        .DecrepationHUFTAX = 0
                                        .DayCountTAX = 0
                                    End If

                                    ' Periodic rows hold no gross amount of their own. The gross
                                    ' value stays on the activation row and is only repeated here
                                    ' as BruttoHUFBallance.
                                    .BruttoHUF = 0
                                    .BruttoHUFBallance = _BallanceBruttoHUF

                                End With

                                ' The extra check on the running balance keeps it at zero once
                                ' accounting has reached salvage. At that point the row's netto
                                ' equals the salvage value and is usually nonzero, and copying it
                                ' back would restart the charges on the next row.
                                If (_FixedAssetsCardPlanRows.NettoHUFBallanceACC <> 0) And (_BallanceNettoHUFACC <> 0) Then _BallanceNettoHUFACC = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
                                ' For tax a finished row has netto 0, so this single check is
                                ' enough to keep the running balance at zero.
                                If (_FixedAssetsCardPlanRows.NettoHUFBallanceTAX <> 0) Then _BallanceNettoHUFTAX = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
                                _BallanceBruttoHUF = _FixedAssetsCardPlanRows.BruttoHUFBallance
                            Next

                    End Select

                End If
                ' The flags are set and committed for every card the query returned, including
                ' cards with no plan rows and cards whose period is not yearly.
                _FixedAssetsCard.IsEditable = False
                _FixedAssetsCard.IsActivated = True
                ' Committing inside the loop saves each card with its new rows before the next
                ' card is read, so an exception partway through keeps the cards already done.
                _ObjectSpace.CommitChanges()
            Next
        End If



    End Sub

#Region "  %%% HELPER %%%  "

    ''' <summary>
    ''' Builds a card's plan from nothing. It writes the activation row, then either a single
    ''' write-off row for small-value assets or periodic rows up to the current period, followed by
    ''' a pass that fills in charges and balances. It throws before creating anything if the card
    ''' already has a plan row.
    ''' </summary>
    Private Sub Activate_FixedAssets(ByVal _ocur As XPObjectSpace, ByVal _FixedAssetsCard As FixedAssetsCard)
        Dim _FixedAssetsCardPlanRowsCollection As New XPCollection(Of FixedAssetsCardPlanRows)(_ocur.Session, CriteriaOperator.Parse("FixedAssetsCard=?", _FixedAssetsCard))
        If _FixedAssetsCardPlanRowsCollection.Count > 0 Then
            ' The message names the card through UniqueObjects.Name. The exception is not caught
            ' here, so callers decide how to report it.
            Throw New Exception(String.Format("A(z) {0} tárgyieszköz már aktiválva lett!", _FixedAssetsCard.UniqueObjects.Name))
        End If

        ' The list holds the activation row followed by the periodic rows, in order. The balance
        ' pass reads index 0 as its starting point and fills the rows from index 1 on.
        Dim _FixedAssetsCardPlanRowsCollection_NEW As New ArrayList

        ' The activation row spans the single activation day and is RowIndex 1, so periodic rows
        ' start at 2. It holds the gross value as BruttoHUF and both netto balances equal to it,
        ' with no charge. Example: 1,200,000 gross gives netto 1,200,000 on both sides.
        Dim _FixedAssetsCardPlanRow_GetSalvage As New FixedAssetsCardPlanRows(_ocur.Session)
        With _FixedAssetsCardPlanRow_GetSalvage
            .FixedAssetsCard = _FixedAssetsCard
            .DateFrom = _FixedAssetsCard.DateActivation
            .DateTo = _FixedAssetsCard.DateActivation
            .RowIndex = 1
            .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eActivated
            .DateExecution = _FixedAssetsCard.DateActivation
            .DayCountACC = 0
            .DayCountTAX = 0
            .KeyACC = _FixedAssetsCard.DCPAccounting.DecrepationPercent
            .KeyTax = _FixedAssetsCard.DCPTax.DecrepationPercent
            .BruttoHUF = _FixedAssetsCard.AmountHUFBrutto
            .SalvageHUF = _FixedAssetsCard.AmountHUFSalvage
            .SalvageHUFBallance = .SalvageHUF
            .DayDecrepationTAX = 0
            .DayDecrepationACC = 0
            .BruttoHUFBallance = .BruttoHUF
            .DecrepationHUFACC = 0
            .NettoHUFBallanceACC = .BruttoHUFBallance - .DecrepationHUFACC
            .DecrepationHUFTAX = 0
            .NettoHUFBallanceTAX = .BruttoHUFBallance - .DecrepationHUFTAX
            .BruttoHUFTerminal = 0
            .NettoHUFTerminalACC = 0
        End With

        ' Small-value assets are written off in full on the activation day. Row 2 charges the
        ' whole gross value for accounting and tax and leaves both netto balances at 0 with
        ' SalvageHUF 0. Both rows are saved by the commit below because they were created in the
        ' session.
        If _FixedAssetsCard.DCPAccounting.FixedAssetsSpecies = eFixedAssetsSpecies.eSmallValueOfFixedAssets Then
            Dim _FixedAssetsCardPlanRow_SmallValue As New FixedAssetsCardPlanRows(_ocur.Session)
            With _FixedAssetsCardPlanRow_SmallValue
                .FixedAssetsCard = _FixedAssetsCard
                .RowIndex = 2
                .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                .DateFrom = _FixedAssetsCard.DateActivation
                .DateTo = _FixedAssetsCard.DateActivation
                .DayCountACC = 1
                .DayCountTAX = 1
                .KeyACC = _FixedAssetsCard.DCPAccounting.DecrepationPercent
                .KeyTax = _FixedAssetsCard.DCPTax.DecrepationPercent
                .SalvageHUF = 0
                .BruttoHUFBallance = _FixedAssetsCard.AmountHUFBrutto
                .DecrepationHUFACC = _FixedAssetsCard.AmountHUFBrutto
                .NettoHUFBallanceACC = 0
                .DecrepationHUFTAX = _FixedAssetsCard.AmountHUFBrutto
                .NettoHUFBallanceTAX = 0
            End With
        Else

            ' Index 0 of the list is now the activation row, which supplies the starting balances
            ' of the pass.
            _FixedAssetsCardPlanRowsCollection_NEW.Add(_FixedAssetsCardPlanRow_GetSalvage)

            '' Visszamaradó éév napjainak évhez viszonítása
            Dim _DecrepationHUFACC As Double = 0
            Dim _DecrepationHUFTAX As Double = 0
            Dim _DateFrom As DateTime = _FixedAssetsCard.DateActivation
            ' _DateTo is 31 December of the current year by the local clock (Now), not the server
            ' time used by the popups. The quarterly loop stops against it.
            Dim _DateTo As DateTime = New Date(Now.Year, 12, 31)
            Dim _YearDayBallance As Long = DateDiff(DateInterval.Day, _DateFrom, _DateTo)
            Dim _RowIndex As Long = 2
            Select Case _FixedAssetsCard.DCPAccounting.FixedAssetsPeriod
                ' The monthly charge is a twelfth of the yearly one: 1,200,000 at 20% gives
                ' 240,000 a year and 20,000 a month.
                Case eFixedAssetsPeriod.eMonth
                    '' HAVI amortizáció
                    _DecrepationHUFACC = _FixedAssetsCardPlanRow_GetSalvage.BruttoHUF * _FixedAssetsCardPlanRow_GetSalvage.KeyACC / 100 / 12
                    _DecrepationHUFTAX = _FixedAssetsCardPlanRow_GetSalvage.BruttoHUF * _FixedAssetsCardPlanRow_GetSalvage.KeyTax / 100 / 12

                    ' _BegDate serves only as the loop's stop marker. The first row starts on the
                    ' activation date itself, held in _newdtfrom.
                    Dim _BegDate As Date = New Date(_DateFrom.Year, _DateFrom.Month, 1)
                    Dim _newdtfrom As Date = _DateFrom
                    ' _EndDate is the last day of the activation month, found as the first day of
                    ' the next month minus one day.
                    Dim _EndDate As Date = New Date(_BegDate.Year, _BegDate.Month, 1).AddMonths(1)
                    _EndDate = _EndDate.AddDays(-1)

                    ' The stop test runs after each row, with _BegDate set to that row's end. A
                    ' row ending on the current month's end does not stop the loop, so a row for
                    ' the following month is still made. Example: activation in February with the
                    ' clock in March gives rows for February, March and April.
                    Do
                        Dim _newRow As New FixedAssetsCardPlanRows(_ocur.Session)
                        With _newRow
                            .FixedAssetsCard = _FixedAssetsCard
                            .RowIndex = _RowIndex
                            .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                            .DateFrom = _newdtfrom
                            .DateTo = _EndDate
                            .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                            .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                            .KeyACC = _FixedAssetsCard.DCPAccounting.DecrepationPercent
                            .KeyTax = _FixedAssetsCard.DCPTax.DecrepationPercent
                            .SalvageHUF = _FixedAssetsCard.AmountHUFSalvage
                        End With
                        _RowIndex += 1
                        _BegDate = _EndDate
                        _newdtfrom = _EndDate.AddDays(1)
                        ' Later rows start on a month's first day, and the first day plus one
                        ' month minus one day gives 28, 29, 30 or 31 as the month needs.
                        _EndDate = New Date(_newdtfrom.Year, _newdtfrom.Month, 1)
                        _EndDate = _EndDate.AddMonths(1)
                        _EndDate = _EndDate.AddDays(-1)

                        _FixedAssetsCardPlanRowsCollection_NEW.Add(_newRow)
                    Loop Until New Date(Now.Year, Now.Month, 1).AddMonths(1).AddDays(-1) < _BegDate

                    ' The starting balances come from the activation row: the gross value for both
                    ' netto sides and for the gross balance.
                    Dim _BallanceNettoHUFACC As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).NettoHUFBallanceACC
                    Dim _BallanceNettoHUFTAX As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).NettoHUFBallanceTAX
                    Dim _BallanceBruttoHUF As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).BruttoHUFBallance
                    ' The pass starts at index 1 and skips the activation row, which keeps the
                    ' values set above.
                    For i As Integer = 1 To _FixedAssetsCardPlanRowsCollection_NEW.Count - 1
                        Dim _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(i), FixedAssetsCardPlanRows)
                        With _FixedAssetsCardPlanRows
                            ' Because DateTo is the month's end, this divisor is the full length
                            ' of the row's month. Example: a row from the 10th to the 28th of a
                            ' 28-day month has 19 days, so the charge is 20,000 * 19 / 28 =
                            ' 13,571.43, rounded to 13,571.
                            Dim _YearDayCount As Long = DateDiff(DateInterval.Day, New Date(.DateFrom.Year, .DateFrom.Month, 1), .DateTo) + 1
                            .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                            .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                            ' The daily rate is rounded to two decimals: 13,571 / 19 gives 714.26.
                            .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                            .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                            '' ACC
                            If _BallanceNettoHUFACC <> 0 Then
                                ' Example: a running balance of 30,000, a charge of 20,000 and
                                ' salvage 20,000 would leave 10,000, below the salvage value. Only
                                ' 10,000 is charged, and netto stays at 20,000.
                                If _BallanceNettoHUFACC - .DecrepationHUFACC <= .SalvageHUF Then
                                    .DecrepationHUFACC = _BallanceNettoHUFACC - .SalvageHUF
                                    .NettoHUFBallanceACC = .SalvageHUF
                                    _BallanceNettoHUFACC = 0
                                    ' With the charge cut, the day count becomes the days the
                                    ' reduced charge covers at the original daily rate. For a
                                    ' 30-day month the rate is 666.67, so 10,000 / 666.67 rounds
                                    ' to 15.
                                    .DayCountACC = Math.Round(.DecrepationHUFACC / .DayDecrepationACC, 0, MidpointRounding.AwayFromZero)
                                Else
                                    .NettoHUFBallanceACC = _BallanceNettoHUFACC - .DecrepationHUFACC
                                End If
                            Else
                                .NettoHUFBallanceACC = .SalvageHUF
                                .DayDecrepationACC = 0
                                .DecrepationHUFACC = 0
                                .DayCountACC = 0
                            End If
                            '' TAX
                            If _BallanceNettoHUFTAX <> 0 Then
                                ' Example: a running tax balance of 12,000 against a charge of
                                ' 20,000 would go below zero, so the charge becomes 12,000 and tax
                                ' netto 0.
                                If _BallanceNettoHUFTAX - .DecrepationHUFTAX <= 0 Then
                                    .DecrepationHUFTAX = _BallanceNettoHUFTAX
                                    .NettoHUFBallanceTAX = 0
                                    _BallanceNettoHUFTAX = 0
                                    .DayCountTAX = Math.Round(.DecrepationHUFTAX / .DayDecrepationTAX, 0, MidpointRounding.AwayFromZero)
                                Else
                                    .NettoHUFBallanceTAX = _BallanceNettoHUFTAX - .DecrepationHUFTAX
                                End If
                            Else
                                .NettoHUFBallanceTAX = 0
                                .DayDecrepationTAX = 0
                                .DecrepationHUFTAX = 0
                                .DayCountTAX = 0
                            End If

                            ' As in every periodic row, BruttoHUF is 0 and the gross value is only
                            ' carried forward as a balance.
                            .BruttoHUF = 0
                            .BruttoHUFBallance = _BallanceBruttoHUF

                        End With

                        ' The running accounting balance is copied only while depreciation is
                        ' still open. Once it is zero it stays zero even though later rows show
                        ' the salvage value as netto.
                        If (_FixedAssetsCardPlanRows.NettoHUFBallanceACC <> 0) And (_BallanceNettoHUFACC <> 0) Then _BallanceNettoHUFACC = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
                        If (_FixedAssetsCardPlanRows.NettoHUFBallanceTAX <> 0) Then _BallanceNettoHUFTAX = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
                        _BallanceBruttoHUF = _FixedAssetsCardPlanRows.BruttoHUFBallance
                    Next


                ' The quarterly charge is a quarter of the yearly one: 240,000 a year gives 60,000
                ' a quarter.
                Case eFixedAssetsPeriod.eQuarter
                    '' NEGYEDÉVES amortizáció
                    _DecrepationHUFACC = _FixedAssetsCardPlanRow_GetSalvage.BruttoHUF * _FixedAssetsCardPlanRow_GetSalvage.KeyACC / 100 / 4
                    _DecrepationHUFTAX = _FixedAssetsCardPlanRow_GetSalvage.BruttoHUF * _FixedAssetsCardPlanRow_GetSalvage.KeyTax / 100 / 4

                    ' As in the monthly case, _BegDate only feeds the stop test, and the first row
                    ' starts on the activation date.
                    Dim _BegDate As Date = New Date(_DateFrom.Year, _DateFrom.Month, 1)
                    Dim _newdtfrom As Date = _DateFrom

                    Dim _EndDate As Date
                    ' These four tests pick the calendar quarter that holds the activation date
                    ' and set _EndDate to its last day. The ranges cover the year without gaps, so
                    ' exactly one test matches. Example: a day in May gives 30 June.
                    If _DateFrom >= New Date(_DateFrom.Year, 1, 1) And _DateFrom <= New Date(_DateFrom.Year, 3, 31) Then
                        _EndDate = New Date(_DateFrom.Year, 3, 31)
                    End If
                    If _DateFrom >= New Date(_DateFrom.Year, 4, 1) And _DateFrom <= New Date(_DateFrom.Year, 6, 30) Then
                        _EndDate = New Date(_DateFrom.Year, 6, 30)
                    End If
                    If _DateFrom >= New Date(_DateFrom.Year, 7, 1) And _DateFrom <= New Date(_DateFrom.Year, 9, 30) Then
                        _EndDate = New Date(_DateFrom.Year, 9, 30)
                    End If
                    If _DateFrom >= New Date(_DateFrom.Year, 10, 1) And _DateFrom <= New Date(_DateFrom.Year, 12, 31) Then
                        _EndDate = New Date(_DateFrom.Year, 12, 31)
                    End If

                    ' The loop stops once the end of the row just made is past 31 December of the
                    ' current year. A row ending exactly on 31 December does not stop it, so one
                    ' more row for the next year's first quarter is made.
                    Do
                        Dim _newRow As New FixedAssetsCardPlanRows(_ocur.Session)
                        With _newRow
                            .FixedAssetsCard = _FixedAssetsCard
                            .RowIndex = _RowIndex
                            .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                            .DateFrom = _newdtfrom
                            .DateTo = _EndDate
                            .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                            .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                            .KeyACC = _FixedAssetsCard.DCPAccounting.DecrepationPercent
                            .KeyTax = _FixedAssetsCard.DCPTax.DecrepationPercent
                            .SalvageHUF = _FixedAssetsCard.AmountHUFSalvage
                        End With
                        _RowIndex += 1
                        _BegDate = _EndDate
                        ' Every later row starts on a quarter's first day, so that day's month
                        ' start plus three months minus one day is the quarter's end.
                        _newdtfrom = _EndDate.AddDays(1)
                        _EndDate = New Date(_newdtfrom.Year, _newdtfrom.Month, 1)
                        _EndDate = _EndDate.AddMonths(3)
                        _EndDate = _EndDate.AddDays(-1)

                        _FixedAssetsCardPlanRowsCollection_NEW.Add(_newRow)
                    Loop Until _DateTo < _BegDate

                    ' The balances again start from the activation row at index 0.
                    Dim _BallanceNettoHUFACC As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).NettoHUFBallanceACC
                    Dim _BallanceNettoHUFTAX As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).NettoHUFBallanceTAX
                    Dim _BallanceBruttoHUF As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).BruttoHUFBallance
                    For i As Integer = 1 To _FixedAssetsCardPlanRowsCollection_NEW.Count - 1
                        Dim _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(i), FixedAssetsCardPlanRows)
                        With _FixedAssetsCardPlanRows
                            ' The divisor is the length of the calendar quarter the row ends with, so
                            ' a first row from a mid-quarter start is prorated, as monthly and yearly
                            ' rows are.
                            Dim _YearDayCount As Long = DateDiff(DateInterval.Day, .DateTo.AddDays(1).AddMonths(-3), .DateTo) + 1
                            ' Example: a row from 10 May to 30 June has 52 days in a 91-day
                            ' quarter, so the charge is 60,000 * 52 / 91 = 34,285.71, rounded to
                            ' 34,286, and the daily rate is 659.35.
                            .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                            .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                            .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                            .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                            '' ACC
                            If _BallanceNettoHUFACC <> 0 Then
                                ' Same salvage limit as in the monthly pass. The charge is cut so
                                ' that the accounting netto lands exactly on SalvageHUF.
                                If _BallanceNettoHUFACC - .DecrepationHUFACC <= .SalvageHUF Then
                                    .DecrepationHUFACC = _BallanceNettoHUFACC - .SalvageHUF
                                    .NettoHUFBallanceACC = .SalvageHUF
                                    _BallanceNettoHUFACC = 0
                                    .DayCountACC = Math.Round(.DecrepationHUFACC / .DayDecrepationACC, 0, MidpointRounding.AwayFromZero)
                                Else
                                    .NettoHUFBallanceACC = _BallanceNettoHUFACC - .DecrepationHUFACC
                                End If
                            Else
                                .NettoHUFBallanceACC = .SalvageHUF
                                .DayDecrepationACC = 0
                                .DecrepationHUFACC = 0
                                .DayCountACC = 0
                            End If
                            '' TAX
                            If _BallanceNettoHUFTAX <> 0 Then
                                ' The tax side stops at zero. The whole remaining tax balance is
                                ' charged in this row and the running balance is cleared.
                                If _BallanceNettoHUFTAX - .DecrepationHUFTAX <= 0 Then
                                    .DecrepationHUFTAX = _BallanceNettoHUFTAX
                                    .NettoHUFBallanceTAX = 0
                                    _BallanceNettoHUFTAX = 0
                                    .DayCountTAX = Math.Round(.DecrepationHUFTAX / .DayDecrepationTAX, 0, MidpointRounding.AwayFromZero)
                                Else
                                    .NettoHUFBallanceTAX = _BallanceNettoHUFTAX - .DecrepationHUFTAX
                                End If
                            Else
                                .NettoHUFBallanceTAX = 0
                                .DayDecrepationTAX = 0
                                .DecrepationHUFTAX = 0
                                .DayCountTAX = 0
                            End If

                            .BruttoHUF = 0
                            .BruttoHUFBallance = _BallanceBruttoHUF

                        End With

                        ' The running balances move forward under the same rules as the monthly
                        ' pass: accounting stays at zero once salvage is reached, and tax copies
                        ' any nonzero netto.
                        If (_FixedAssetsCardPlanRows.NettoHUFBallanceACC <> 0) And (_BallanceNettoHUFACC <> 0) Then _BallanceNettoHUFACC = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
                        If (_FixedAssetsCardPlanRows.NettoHUFBallanceTAX <> 0) Then _BallanceNettoHUFTAX = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
                        _BallanceBruttoHUF = _FixedAssetsCardPlanRows.BruttoHUFBallance
                    Next


                ' The yearly charge is the full percentage of the gross value: 1,200,000 at 20%
                ' gives 240,000.
                Case eFixedAssetsPeriod.eYear
                    '' Éves amortizáció
                    _DecrepationHUFACC = _FixedAssetsCardPlanRow_GetSalvage.BruttoHUF * _FixedAssetsCardPlanRow_GetSalvage.KeyACC / 100
                    _DecrepationHUFTAX = _FixedAssetsCardPlanRow_GetSalvage.BruttoHUF * _FixedAssetsCardPlanRow_GetSalvage.KeyTax / 100

                    ' _cYear counts calendar years, and the loop stops right after it passes
                    ' Now.Year, so rows run through the current year. The test comes after the
                    ' body, so an activation date in a later year still gets one row.
                    Dim _cYear As Long = _DateFrom.Year
                    Dim _BegDate As Date = _DateFrom
                    ' The first row runs from the activation date to 31 December of that year.
                    ' Later rows cover whole years.
                    Dim _EndDate As New Date(_cYear + 1, 1, 1)
                    _EndDate = _EndDate.AddDays(-1)

                    Do
                        Dim _newRow As New FixedAssetsCardPlanRows(_ocur.Session)
                        With _newRow
                            .FixedAssetsCard = _FixedAssetsCard
                            .RowIndex = _RowIndex
                            .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                            .DateFrom = _BegDate
                            .DateTo = _EndDate
                            .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                            .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                            .KeyACC = _FixedAssetsCard.DCPAccounting.DecrepationPercent
                            .KeyTax = _FixedAssetsCard.DCPTax.DecrepationPercent
                            .SalvageHUF = _FixedAssetsCard.AmountHUFSalvage
                        End With
                        _RowIndex += 1
                        _cYear += 1
                        _BegDate = _EndDate.AddDays(1)
                        _EndDate = New Date(_BegDate.Year + 1, 1, 1)
                        _EndDate = _EndDate.AddDays(-1)

                        _FixedAssetsCardPlanRowsCollection_NEW.Add(_newRow)

                    Loop Until Now.Year < _cYear

                    Dim _BallanceNettoHUFACC As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).NettoHUFBallanceACC
                    Dim _BallanceNettoHUFTAX As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).NettoHUFBallanceTAX
                    Dim _BallanceBruttoHUF As Double = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(0), FixedAssetsCardPlanRows).BruttoHUFBallance
                    For i As Integer = 1 To _FixedAssetsCardPlanRowsCollection_NEW.Count - 1
                        Dim _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows = TryCast(_FixedAssetsCardPlanRowsCollection_NEW(i), FixedAssetsCardPlanRows)
                        With _FixedAssetsCardPlanRows
                            ' With DateTo on 31 December the divisor is the year length, 365 or
                            ' 366. Example: activation on 1 July of a 365-day year gives 184 days,
                            ' and 240,000 * 184 / 365 = 120,986.30, rounded to 120,986.
                            Dim _YearDayCount As Long = DateDiff(DateInterval.Day, New Date(.DateFrom.Year, 1, 1), .DateTo) + 1
                            .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                            .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                            ' The daily rate for that example is 120,986 / 184 = 657.53, the same
                            ' as a full year's, since both charges come from one yearly amount.
                            .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                            .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                            '' ACC
                            If _BallanceNettoHUFACC <> 0 Then
                                ' The accounting netto is held at the salvage value. Once it gets
                                ' there, the running balance is set to zero and later yearly rows
                                ' take the Else branch.
                                If _BallanceNettoHUFACC - .DecrepationHUFACC <= .SalvageHUF Then
                                    .DecrepationHUFACC = _BallanceNettoHUFACC - .SalvageHUF
                                    .NettoHUFBallanceACC = .SalvageHUF
                                    _BallanceNettoHUFACC = 0
                                    .DayCountACC = Math.Round(.NettoHUFBallanceACC / .DayDecrepationACC, 0, MidpointRounding.AwayFromZero)
                                Else
                                    .NettoHUFBallanceACC = _BallanceNettoHUFACC - .DecrepationHUFACC
                                End If
                            Else
                                .NettoHUFBallanceACC = .SalvageHUF
                                .DayDecrepationACC = 0
                                .DecrepationHUFACC = 0
                                .DayCountACC = 0
                            End If
                            '' TAX
                            If _BallanceNettoHUFTAX <> 0 Then
                                ' The tax side runs to zero. The row that reaches zero takes the
                                ' whole remaining tax balance as its charge.
                                If _BallanceNettoHUFTAX - .DecrepationHUFTAX <= 0 Then
                                    .DecrepationHUFTAX = _BallanceNettoHUFTAX
                                    .NettoHUFBallanceTAX = 0
                                    _BallanceNettoHUFTAX = 0
                                    .DayCountTAX = Math.Round(.NettoHUFBallanceACC / .DayDecrepationTAX, 0, MidpointRounding.AwayFromZero)
                                Else
                                    .NettoHUFBallanceTAX = _BallanceNettoHUFTAX - .DecrepationHUFTAX
                                End If
                            Else
                                .NettoHUFBallanceTAX = 0
                                .DayDecrepationTAX = 0
                                .DecrepationHUFTAX = 0
                                .DayCountTAX = 0
                            End If

                            .BruttoHUF = 0
                            .BruttoHUFBallance = _BallanceBruttoHUF

                        End With

                        ' These updates feed the next yearly row. They follow the same rules as
                        ' the monthly and quarterly passes.
                        If (_FixedAssetsCardPlanRows.NettoHUFBallanceACC <> 0) And (_BallanceNettoHUFACC <> 0) Then _BallanceNettoHUFACC = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
                        If (_FixedAssetsCardPlanRows.NettoHUFBallanceTAX <> 0) Then _BallanceNettoHUFTAX = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
                        _BallanceBruttoHUF = _FixedAssetsCardPlanRows.BruttoHUFBallance
                    Next

            End Select
        End If

        ' Locking the card and flagging it activated puts it in the state the terminate and
        ' year-opening actions look for. The commit saves all rows created above together with the
        ' flags.
        _FixedAssetsCard.IsEditable = False
        _FixedAssetsCard.IsActivated = True
        _ocur.CommitChanges()
    End Sub

    ''' <summary>
    ''' Reverses activation by deleting all of the card's plan rows and clearing IsActivated, in a
    ''' single commit. A card that is not activated is left alone and nothing is committed.
    ''' </summary>
    Private Sub Activate_Storno_FixedAssets(ByVal _ocur As XPObjectSpace, ByVal _FixedAssetsCard As FixedAssetsCard)
        If _FixedAssetsCard.IsActivated Then
            Dim _FixedAssetsCardPlanRowsCollection As New XPCollection(Of FixedAssetsCardPlanRows)(_ocur.Session, CriteriaOperator.Parse("FixedAssetsCard=?", _FixedAssetsCard))
            If _FixedAssetsCardPlanRowsCollection.Count > 0 Then
                ' Delete marks the rows in the object space, and they are removed when the commit
                ' below runs.
                _ocur.Delete(_FixedAssetsCardPlanRowsCollection)
            End If

            _FixedAssetsCard.IsActivated = False
            _ocur.CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' Ends the plan at the popup's execution date. It finds the row for the period containing the
    ''' day before that date, the last day held, and deletes it and all later rows. In their place
    ''' it adds a partial row up to that day and a terminate row holding the residual values. With
    ''' no popup object nothing is built, and only an empty delete list is committed.
    ''' </summary>
    Private Sub Terminate_FixedAssets(ByVal _ocur As XPObjectSpace,
                                      ByVal _FixedAssetsCard As FixedAssetsCard,
                                      ByVal _FixedAssetsTerminatePopup As FixedAssetsTerminatePopup)

        ' ACollection gathers the rows to delete: the matched row for the period that holds the
        ' last kept day, and every row after it in RowIndex order.
        Dim ACollection As New ArrayList
        If Not _FixedAssetsTerminatePopup Is Nothing Then
            ' The period type in the accounting settings decides how the period holding the last
            ' kept day is found and how the partial charge is scaled.
            Select Case _FixedAssetsCard.DCPAccounting.FixedAssetsPeriod
                Case eFixedAssetsPeriod.eMonth
                    '' HAVI amortizáció
                    Dim _DateFrom As Date = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, _FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Month, 1)
                    Dim _DateTo As Date = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, _FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Month, 1)
                    _DateTo = _DateTo.AddMonths(1)
                    _DateTo = _DateTo.AddDays(-1)

                    Dim _RowIndex As Integer = 0
                    ' Sorting the card's own row collection makes the loop meet rows in plan
                    ' order. Once a row matches, every later row is collected as well.
                    _FixedAssetsCard.FixedAssetsCardPlanRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    For Each _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows In _FixedAssetsCard.FixedAssetsCardPlanRows
                        ' The row that ends at the period's end and starts within it matches, so
                        ' the activation period's row, which starts on the activation date, is
                        ' found too. If nothing matches, _RowIndex stays 0 and no row is
                        ' collected.
                        If _FixedAssetsCardPlanRows.DateFrom >= _DateFrom And _FixedAssetsCardPlanRows.DateTo = _DateTo Then
                            ' _RowIndex becomes the index of the row before the match, the last
                            ' row kept whole. It stays nonzero for the rest of the loop, so the
                            ' matched row and all rows after it are added.
                            _RowIndex = _FixedAssetsCardPlanRows.RowIndex - 1
                        End If
                        If _RowIndex <> 0 Then
                            ACollection.Add(_FixedAssetsCardPlanRows)
                        End If
                    Next

                    '' Ez az amelyhez az utolsó sor van az árból
                    Dim _FixedAssetsCardPlanRows_1 As FixedAssetsCardPlanRows = _ocur.FindObject(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard=? AND RowIndex=?", _FixedAssetsCard, _RowIndex))

                    ' The row before the match supplies the balances, keys and salvage value the
                    ' partial row continues from. Its gross balance times the key, divided by 12,
                    ' gives the monthly charge: 1,200,000 at 20% gives 20,000. The lookup needs a
                    ' matched row.
                    Dim _DecrepationHUFACC As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCardPlanRows_1.KeyACC / 100 / 12
                    Dim _DecrepationHUFTAX As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCardPlanRows_1.KeyTax / 100 / 12

                    ' The partial row takes the matched row's place under the same RowIndex, and
                    ' the matched row is deleted at the end.
                    Dim _FixedAssetsCardPlanRows_2 As New FixedAssetsCardPlanRows(_ocur.Session)

                    With _FixedAssetsCardPlanRows_2
                        ' The partial row starts where the matching row started (after the
                        ' activation row, that is the activation date, not the day after it) and
                        ' ends the day before the execution date, so the execution day itself is
                        ' outside it.
                        .DateFrom = CType(ACollection(0), FixedAssetsCardPlanRows).DateFrom
                        .DateTo = _FixedAssetsTerminatePopup.DateExecution.AddDays(-1)
                        ' Both counts include the first and the last day. Example: a row from
                        ' the 1st to the 10th of a 30-day month gives DayCount 10 and _MonthDays
                        ' 30, so the charge is 20,000 * 10 / 30 = 6,667.
                        Dim _MonthDays As Long = DateDiff(DateInterval.Day, .DateFrom, .DateFrom.AddMonths(1).AddDays(-1)) + 1
                        .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1

                        .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _MonthDays, 0, MidpointRounding.AwayFromZero)
                        .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _MonthDays, 0, MidpointRounding.AwayFromZero)
                        ' The daily rate is taken from the scaled charge: 6,667 over 10 days gives
                        ' 666.70.
                        .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                        .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                        .FixedAssetsCard = _FixedAssetsCard
                        ' _RowIndex is one below the matched row, so adding one gives the matched
                        ' row's own index.
                        .RowIndex = _RowIndex + 1
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                        .FixedAssetsTerminalReason = eFixedAssetsTerminalReason.eNone
                        .SalvageHUF = _FixedAssetsCardPlanRows_1.SalvageHUF
                        ' The salvage limit is applied to the kept row's netto. Example: a kept
                        ' netto of 25,000, salvage 20,000 and a charge of 6,667 would leave
                        ' 18,333, so the charge becomes 5,000 and netto 20,000.
                        If _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .DecrepationHUFACC <= .SalvageHUF Then
                            .DecrepationHUFACC = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .SalvageHUF
                            .NettoHUFBallanceACC = .SalvageHUF
                            .DayCountACC = Math.Round(.NettoHUFBallanceACC / .DayDecrepationACC, 0, MidpointRounding.AwayFromZero)
                        Else
                            .NettoHUFBallanceACC = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .DecrepationHUFACC
                        End If
                        ' The tax side is limited at zero. If the charge would overrun the kept
                        ' row's tax netto, the whole remaining amount is charged.
                        If _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX - .DecrepationHUFTAX <= 0 Then
                            .DecrepationHUFTAX = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX
                            .NettoHUFBallanceTAX = 0
                            .DayCountTAX = Math.Round(.NettoHUFBallanceACC / .DayDecrepationTAX, 0, MidpointRounding.AwayFromZero)
                        Else
                            .NettoHUFBallanceTAX = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX - .DecrepationHUFTAX
                        End If

                        .BruttoHUF = 0
                        ' The gross balance is carried over unchanged, because termination is
                        ' recorded on the next row, not here.
                        .BruttoHUFBallance = _FixedAssetsCardPlanRows_1.BruttoHUFBallance

                    End With

                    ' The terminate row follows the partial row. It records the popup's execution
                    ' date and reason, zeroes keys, charges and balances, and holds the values at
                    ' termination in its own fields.
                    Dim _FixedAssetsCardPlanRows_3 As New FixedAssetsCardPlanRows(_ocur.Session)
                    With _FixedAssetsCardPlanRows_3

                        .FixedAssetsTerminalReason = _FixedAssetsTerminatePopup.FixedAssetsTerminalReason

                        .FixedAssetsCard = _FixedAssetsCard
                        .RowIndex = _FixedAssetsCardPlanRows_2.RowIndex + 1
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eTerminate
                        .FixedAssetsTerminalReason = _FixedAssetsTerminatePopup.FixedAssetsTerminalReason
                        .DateExecution = _FixedAssetsTerminatePopup.DateExecution

                        .DayCountTAX = 0
                        .KeyTax = 0
                        .KeyACC = 0
                        .BruttoHUFBallance = 0
                        .SalvageHUF = 0
                        .DayDecrepationACC = 0
                        .DecrepationHUFACC = 0
                        .NettoHUFBallanceACC = 0
                        .DayDecrepationTAX = 0
                        .DecrepationHUFTAX = 0
                        .NettoHUFBallanceTAX = 0

                        ' The terminal values are the partial row's balances. Example: gross
                        ' 1,200,000 and a partial-row netto of 493,333 give BruttoHUFTerminal
                        ' 1,200,000 and NettoHUFTerminalACC 493,333.
                        .BruttoHUFTerminal = _FixedAssetsCardPlanRows_2.BruttoHUFBallance
                        .NettoHUFTerminalACC = _FixedAssetsCardPlanRows_2.NettoHUFBallanceACC

                    End With
                Case eFixedAssetsPeriod.eQuarter
                    '' NEGYEDÉVES amortizáció
                    Dim _DateFrom As Date
                    Dim _DateTo As Date
                    ' Finds the calendar quarter that contains the day before the execution
                    ' date, the last day held. The matching plan row has to end at that
                    ' quarter's end and start within it.
                    If _FixedAssetsTerminatePopup.DateExecution.AddDays(-1) >= New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 1, 1) And _FixedAssetsTerminatePopup.DateExecution.AddDays(-1) <= New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 3, 31) Then
                        _DateFrom = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 1, 1)
                        _DateTo = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 3, 31)
                    End If
                    If _FixedAssetsTerminatePopup.DateExecution.AddDays(-1) >= New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 4, 1) And _FixedAssetsTerminatePopup.DateExecution.AddDays(-1) <= New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 6, 30) Then
                        _DateFrom = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 4, 1)
                        _DateTo = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 6, 30)
                    End If

                    If _FixedAssetsTerminatePopup.DateExecution.AddDays(-1) >= New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 7, 1) And _FixedAssetsTerminatePopup.DateExecution.AddDays(-1) <= New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 9, 30) Then
                        _DateFrom = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 7, 1)
                        _DateTo = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 9, 30)
                    End If
                    If _FixedAssetsTerminatePopup.DateExecution.AddDays(-1) >= New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 10, 1) And _FixedAssetsTerminatePopup.DateExecution.AddDays(-1) <= New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 12, 31) Then
                        _DateFrom = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 10, 1)
                        _DateTo = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 12, 31)
                    End If

                    ' The matching works as in the monthly case, here against the bounds of the
                    ' quarter. The matched row and every later row are collected for deletion.
                    Dim _RowIndex As Integer = 0
                    _FixedAssetsCard.FixedAssetsCardPlanRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    For Each _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows In _FixedAssetsCard.FixedAssetsCardPlanRows
                        If _FixedAssetsCardPlanRows.DateFrom >= _DateFrom And _FixedAssetsCardPlanRows.DateTo = _DateTo Then
                            _RowIndex = _FixedAssetsCardPlanRows.RowIndex - 1
                        End If
                        If _RowIndex <> 0 Then
                            ACollection.Add(_FixedAssetsCardPlanRows)
                        End If
                    Next

                    '' Ez az amelyhez az utolsó sor van az árból
                    Dim _FixedAssetsCardPlanRows_1 As FixedAssetsCardPlanRows = _ocur.FindObject(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard=? AND RowIndex=?", _FixedAssetsCard, _RowIndex))

                    ' The quarterly charge is the kept row's gross balance times the key divided
                    ' by 4: 240,000 a year gives 60,000.
                    Dim _DecrepationHUFACC As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCardPlanRows_1.KeyACC / 100 / 4
                    Dim _DecrepationHUFTAX As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCardPlanRows_1.KeyTax / 100 / 4

                    Dim _FixedAssetsCardPlanRows_2 As New FixedAssetsCardPlanRows(_ocur.Session)

                    With _FixedAssetsCardPlanRows_2
                        .DateFrom = CType(ACollection(0), FixedAssetsCardPlanRows).DateFrom
                        .DateTo = _FixedAssetsTerminatePopup.DateExecution.AddDays(-1)
                        ' Here _MonthDays is the quarter length, counted from the partial row's
                        ' start.
                        Dim _MonthDays As Long = DateDiff(DateInterval.Day, .DateFrom, .DateFrom.AddMonths(3).AddDays(-1)) + 1
                        .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1

                        ' Example: a partial row from 1 April to 15 May has 45 days against the 91
                        ' days from 1 April to 30 June, so 60,000 * 45 / 91 = 29,670.33, rounded
                        ' to 29,670.
                        .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _MonthDays, 0, MidpointRounding.AwayFromZero)
                        .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _MonthDays, 0, MidpointRounding.AwayFromZero)
                        .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                        .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                        .FixedAssetsCard = _FixedAssetsCard
                        .RowIndex = _RowIndex + 1
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                        .FixedAssetsTerminalReason = eFixedAssetsTerminalReason.eNone
                        .SalvageHUF = _FixedAssetsCardPlanRows_1.SalvageHUF
                        ' The salvage and zero limits work as in the monthly case, starting from
                        ' the balances of the row before the match.
                        If _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .DecrepationHUFACC <= .SalvageHUF Then
                            .DecrepationHUFACC = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .SalvageHUF
                            .NettoHUFBallanceACC = .SalvageHUF
                            .DayCountACC = Math.Round(.NettoHUFBallanceACC / .DayDecrepationACC, 0, MidpointRounding.AwayFromZero)
                        Else
                            .NettoHUFBallanceACC = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .DecrepationHUFACC
                        End If
                        If _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX - .DecrepationHUFTAX <= 0 Then
                            .DecrepationHUFTAX = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX
                            .NettoHUFBallanceTAX = 0
                            .DayCountTAX = Math.Round(.NettoHUFBallanceACC / .DayDecrepationTAX, 0, MidpointRounding.AwayFromZero)
                        Else
                            .NettoHUFBallanceTAX = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX - .DecrepationHUFTAX
                        End If

                        .BruttoHUF = 0
                        .BruttoHUFBallance = _FixedAssetsCardPlanRows_1.BruttoHUFBallance

                    End With

                    ' The terminate row is built as in the monthly case and also sets DayCountACC
                    ' to 0.
                    Dim _FixedAssetsCardPlanRows_3 As New FixedAssetsCardPlanRows(_ocur.Session)
                    With _FixedAssetsCardPlanRows_3

                        .FixedAssetsTerminalReason = _FixedAssetsTerminatePopup.FixedAssetsTerminalReason

                        .FixedAssetsCard = _FixedAssetsCard
                        .RowIndex = _FixedAssetsCardPlanRows_2.RowIndex + 1
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eTerminate
                        .FixedAssetsTerminalReason = _FixedAssetsTerminatePopup.FixedAssetsTerminalReason
                        .DateExecution = _FixedAssetsTerminatePopup.DateExecution

                        .DayCountACC = 0
                        .DayCountTAX = 0
                        .KeyTax = 0
                        .KeyACC = 0
                        .BruttoHUFBallance = 0
                        .SalvageHUF = 0
                        .DayDecrepationACC = 0
                        .DecrepationHUFACC = 0
                        .NettoHUFBallanceACC = 0
                        .DayDecrepationTAX = 0
                        .DecrepationHUFTAX = 0
                        .NettoHUFBallanceTAX = 0

                        ' The values at termination come from the partial row just built, after
                        ' its limits have been applied.
                        .BruttoHUFTerminal = _FixedAssetsCardPlanRows_2.BruttoHUFBallance
                        .NettoHUFTerminalACC = _FixedAssetsCardPlanRows_2.NettoHUFBallanceACC
                    End With
                Case eFixedAssetsPeriod.eYear
                    '' ÉVES amortizáció
                    Dim _DateFrom As Date = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 1, 1)
                    Dim _DateTo As Date = New Date(_FixedAssetsTerminatePopup.DateExecution.AddDays(-1).Year, 12, 31)

                    Dim _RowIndex As Integer = 0
                    _FixedAssetsCard.FixedAssetsCardPlanRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    For Each _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows In _FixedAssetsCard.FixedAssetsCardPlanRows
                        If _FixedAssetsCardPlanRows.DateFrom >= _DateFrom And _FixedAssetsCardPlanRows.DateTo = _DateTo Then
                            _RowIndex = _FixedAssetsCardPlanRows.RowIndex - 1
                        End If
                        If _RowIndex <> 0 Then
                            ACollection.Add(_FixedAssetsCardPlanRows)
                        End If
                    Next

                    '' Ez az amelyhez az utolsó sor van az árból
                    Dim _FixedAssetsCardPlanRows_1 As FixedAssetsCardPlanRows = _ocur.FindObject(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard=? AND RowIndex=?", _FixedAssetsCard, _RowIndex))

                    ' The yearly charge is the full percentage of the kept row's gross balance,
                    ' with no division by period count.
                    Dim _DecrepationHUFACC As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCardPlanRows_1.KeyACC / 100
                    Dim _DecrepationHUFTAX As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCardPlanRows_1.KeyTax / 100

                    Dim _FixedAssetsCardPlanRows_2 As New FixedAssetsCardPlanRows(_ocur.Session)

                    With _FixedAssetsCardPlanRows_2
                        .DateFrom = CType(ACollection(0), FixedAssetsCardPlanRows).DateFrom
                        .DateTo = _FixedAssetsTerminatePopup.DateExecution.AddDays(-1)
                        ' This is the year length, 365 or 366, counted like the day counts
                        ' below with both ends included.
                        Dim _MonthDays As Long = DateDiff(DateInterval.Day, New Date(.DateFrom.Year, 1, 1), New Date(.DateFrom.Year, 12, 31)) + 1
                        .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1

                        ' Example: a partial row of 100 days in a 365-day year gives 240,000 * 100
                        ' / 365 = 65,753.42, rounded to 65,753.
                        .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _MonthDays, 0, MidpointRounding.AwayFromZero)
                        .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _MonthDays, 0, MidpointRounding.AwayFromZero)
                        .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                        .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                        .FixedAssetsCard = _FixedAssetsCard
                        .RowIndex = _RowIndex + 1
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                        .FixedAssetsTerminalReason = eFixedAssetsTerminalReason.eNone
                        .SalvageHUF = _FixedAssetsCardPlanRows_1.SalvageHUF
                        ' The kept row's balances are reduced by the partial charge, held at
                        ' salvage for accounting and at zero for tax.
                        If _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .DecrepationHUFACC <= .SalvageHUF Then
                            .DecrepationHUFACC = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .SalvageHUF
                            .NettoHUFBallanceACC = .SalvageHUF
                            .DayCountACC = Math.Round(.NettoHUFBallanceACC / .DayDecrepationACC, 0, MidpointRounding.AwayFromZero)
                        Else
                            .NettoHUFBallanceACC = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC - .DecrepationHUFACC
                        End If
                        If _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX - .DecrepationHUFTAX <= 0 Then
                            .DecrepationHUFTAX = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX
                            .NettoHUFBallanceTAX = 0
                            .DayCountTAX = Math.Round(.NettoHUFBallanceACC / .DayDecrepationTAX, 0, MidpointRounding.AwayFromZero)
                        Else
                            .NettoHUFBallanceTAX = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX - .DecrepationHUFTAX
                        End If

                        .BruttoHUF = 0
                        .BruttoHUFBallance = _FixedAssetsCardPlanRows_1.BruttoHUFBallance

                    End With

                    Dim _FixedAssetsCardPlanRows_3 As New FixedAssetsCardPlanRows(_ocur.Session)
                    With _FixedAssetsCardPlanRows_3

                        .FixedAssetsTerminalReason = _FixedAssetsTerminatePopup.FixedAssetsTerminalReason

                        .FixedAssetsCard = _FixedAssetsCard
                        ' The terminate row sits right after the partial row, so it is the last
                        ' row in RowIndex order. Terminate_Storno_FixedAssets relies on that
                        ' position.
                        .RowIndex = _FixedAssetsCardPlanRows_2.RowIndex + 1
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eTerminate
                        .FixedAssetsTerminalReason = _FixedAssetsTerminatePopup.FixedAssetsTerminalReason
                        .DateExecution = _FixedAssetsTerminatePopup.DateExecution

                        .DayCountACC = 0
                        .DayCountTAX = 0
                        .KeyTax = 0
                        .KeyACC = 0
                        .BruttoHUFBallance = 0
                        .SalvageHUF = 0
                        .DayDecrepationACC = 0
                        .DecrepationHUFACC = 0
                        .NettoHUFBallanceACC = 0
                        .DayDecrepationTAX = 0
                        .DecrepationHUFTAX = 0
                        .NettoHUFBallanceTAX = 0

                        .BruttoHUFTerminal = _FixedAssetsCardPlanRows_2.BruttoHUFBallance
                        .NettoHUFTerminalACC = _FixedAssetsCardPlanRows_2.NettoHUFBallanceACC

                    End With
            End Select
            ' The card is flagged terminal, with DateTerminal and the reason copied from the
            ' popup, only when a popup object was supplied.
            _FixedAssetsCard.IsTerminal = True
            _FixedAssetsCard.DateTerminal = _FixedAssetsTerminatePopup.DateExecution
            _FixedAssetsCard.FixedAssetsTerminalReason = _FixedAssetsTerminatePopup.FixedAssetsTerminalReason
        End If

        ' Deletion comes after the new rows have read the values they need. The removal and the
        ' new rows are saved by the same commit.
        _ocur.Delete(ACollection)
        _ocur.CommitChanges()
    End Sub

    ''' <summary>
    ''' Undoes a termination. It deletes the last two rows, the terminate row and the partial row,
    ''' and regenerates periodic rows from the partial row's start date, continuing its RowIndex and
    ''' the balances it started from. The card needs at least two plan rows, which holds after
    ''' Terminate_FixedAssets.
    ''' </summary>
    Private Sub Terminate_Storno_FixedAssets(ByVal _ocur As XPObjectSpace, ByVal _FixedAssetsCard As FixedAssetsCard)
        Dim ACollection As New ArrayList

        Dim _FixedAssetsCardPlanRows_1 As FixedAssetsCardPlanRows
        Dim _ACollection_NEW As ArrayList
        ' Sorting makes the last two positions the terminate row and the partial row, and position
        ' 0 the activation row, whose keys the charges use.
        _FixedAssetsCard.FixedAssetsCardPlanRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        ' The two rows are captured before any new row is created, so these positions still point
        ' at them.
        ACollection.Add(_FixedAssetsCard.FixedAssetsCardPlanRows(_FixedAssetsCard.FixedAssetsCardPlanRows.Count - 1))
        ACollection.Add(_FixedAssetsCard.FixedAssetsCardPlanRows(_FixedAssetsCard.FixedAssetsCardPlanRows.Count - 2))
        '' Ami utolsó előtti sort tartalmaz
        Select Case _FixedAssetsCard.DCPAccounting.FixedAssetsPeriod
            ' The partial row at Count - 2 is read as _FixedAssetsCardPlanRows_1. Its start date,
            ' RowIndex, keys, salvage value and gross balance seed the rebuilt rows.
            Case eFixedAssetsPeriod.eMonth
                '' HAVI amortizáció
                _FixedAssetsCardPlanRows_1 = _FixedAssetsCard.FixedAssetsCardPlanRows(_FixedAssetsCard.FixedAssetsCardPlanRows.Count - 2)

                _ACollection_NEW = New ArrayList

                '' Visszamaradó éév napjainak évhez viszonítása melyet elosztom a szorzott havi napokkal
                Dim _DecrepationHUFACC As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCard.FixedAssetsCardPlanRows(0).KeyACC / 100 / 12
                ' The monthly charge uses the partial row's gross balance with the activation
                ' row's key: 1,200,000 at 20% gives 20,000 a month.
                Dim _DecrepationHUFTAX As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCard.FixedAssetsCardPlanRows(0).KeyTax / 100 / 12

                Dim _DateFrom As DateTime = _FixedAssetsCardPlanRows_1.DateFrom
                ' _DateTo is 31 December of the current year by the local clock. Because the test
                ' comes after each row, one row beyond it, for January of the next year, is still
                ' made.
                Dim _DateTo As DateTime = New Date(Now.Year, 12, 31)
                ' New rows start at the partial row's index, so the first regenerated row takes
                ' its place in the order.
                Dim _RowIndex As Long = _FixedAssetsCardPlanRows_1.RowIndex

                Dim _BegDate As Date = New Date(_DateFrom.Year, _DateFrom.Month, 1)
                Dim _newdtfrom As Date = _DateFrom
                Dim _EndDate As Date = New Date(_BegDate.Year, _BegDate.Month, 1).AddMonths(1)
                _EndDate = _EndDate.AddDays(-1)

                Do
                    Dim _newRow As New FixedAssetsCardPlanRows(_ocur.Session)
                    With _newRow
                        .FixedAssetsCard = _FixedAssetsCard
                        .RowIndex = _RowIndex
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                        .DateFrom = _newdtfrom
                        .DateTo = _EndDate
                        .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .KeyACC = _FixedAssetsCardPlanRows_1.KeyACC
                        .KeyTax = _FixedAssetsCardPlanRows_1.KeyTax
                        .SalvageHUF = _FixedAssetsCardPlanRows_1.SalvageHUF
                    End With
                    _RowIndex += 1
                    _BegDate = _EndDate
                    _newdtfrom = _EndDate.AddDays(1)
                    _EndDate = New Date(_newdtfrom.Year, _newdtfrom.Month, 1)
                    _EndDate = _EndDate.AddMonths(1)
                    _EndDate = _EndDate.AddDays(-1)

                    _ACollection_NEW.Add(_newRow)
                Loop Until _DateTo < _BegDate

                ' Adding back the partial row's charge restores the balance it started from.
                ' Example: a partial charge of 6,667 and netto 493,333 give 500,000.
                Dim _BallanceNettoHUFACC As Double = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC + _FixedAssetsCardPlanRows_1.DecrepationHUFACC
                Dim _BallanceNettoHUFTAX As Double = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX + _FixedAssetsCardPlanRows_1.DecrepationHUFTAX
                Dim _BallanceBruttoHUF As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance
                ' Unlike activation, the pass starts at index 0, because every row in this list is
                ' new.
                For i As Integer = 0 To _ACollection_NEW.Count - 1
                    Dim _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows = TryCast(_ACollection_NEW(i), FixedAssetsCardPlanRows)
                    With _FixedAssetsCardPlanRows
                        ' As in activation, the divisor is the length of the row's calendar
                        ' month, so a first row from a mid-month start is prorated.
                        Dim _YearDayCount As Long = DateDiff(DateInterval.Day, New Date(.DateFrom.Year, .DateFrom.Month, 1), .DateTo) + 1
                        ' Example: a first row from the 10th to the 31st of a 31-day month has 22
                        ' days, so 20,000 * 22 / 31 = 14,193.55, rounded to 14,194.
                        .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                        .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                        .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                        .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                        '' ACC
                        If _BallanceNettoHUFACC <> 0 Then
                            ' The accounting netto is held at the salvage value here too, so the
                            ' rebuilt plan ends where the original one would have.
                            If _BallanceNettoHUFACC - .DecrepationHUFACC <= .SalvageHUF Then
                                .DecrepationHUFACC = _BallanceNettoHUFACC - .SalvageHUF
                                .NettoHUFBallanceACC = .SalvageHUF
                                _BallanceNettoHUFACC = 0
                                ' Math.Round without a mode rounds halves to even, while the
                                ' charges above round halves away from zero.
                                .DayCountACC = Math.Round(.DecrepationHUFACC / .DayDecrepationACC)
                            Else
                                .NettoHUFBallanceACC = _BallanceNettoHUFACC - .DecrepationHUFACC
                            End If
                        Else
                            .NettoHUFBallanceACC = .SalvageHUF
                            .DayDecrepationACC = 0
                            .DecrepationHUFACC = 0
                            .DayCountACC = 0
                        End If
                        '' TAX
                        If _BallanceNettoHUFTAX <> 0 Then
                            ' The tax netto runs to zero. The row that gets there takes the
                            ' remaining balance and clears the running value.
                            If _BallanceNettoHUFTAX - .DecrepationHUFTAX <= 0 Then
                                .DecrepationHUFTAX = _BallanceNettoHUFTAX
                                .NettoHUFBallanceTAX = 0
                                _BallanceNettoHUFTAX = 0
                                .DayCountTAX = Math.Round(.DecrepationHUFTAX / .DayDecrepationTAX)
                            Else
                                .NettoHUFBallanceTAX = _BallanceNettoHUFTAX - .DecrepationHUFTAX
                            End If
                        Else
                            .NettoHUFBallanceTAX = 0
                            .DayDecrepationTAX = 0
                            .DecrepationHUFTAX = 0
                            .DayCountTAX = 0
                        End If

                        .BruttoHUF = 0
                        .BruttoHUFBallance = _BallanceBruttoHUF

                    End With

                    ' The running balances are updated as in activation, so the accounting side
                    ' stays at zero once salvage is reached.
                    If (_FixedAssetsCardPlanRows.NettoHUFBallanceACC <> 0) And (_BallanceNettoHUFACC <> 0) Then _BallanceNettoHUFACC = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
                    If (_FixedAssetsCardPlanRows.NettoHUFBallanceTAX <> 0) Then _BallanceNettoHUFTAX = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
                    _BallanceBruttoHUF = _FixedAssetsCardPlanRows.BruttoHUFBallance
                Next

            Case eFixedAssetsPeriod.eQuarter
                '' NEGYEDÉVES amortizáció

                _FixedAssetsCardPlanRows_1 = _FixedAssetsCard.FixedAssetsCardPlanRows(_FixedAssetsCard.FixedAssetsCardPlanRows.Count - 2)

                _ACollection_NEW = New ArrayList

                '' Visszamaradó éév napjainak évhez viszonítása melyet elosztom a szorzott havi napokkal
                Dim _DecrepationHUFACC As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCard.FixedAssetsCardPlanRows(0).KeyACC / 100 / 4
                Dim _DecrepationHUFTAX As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCard.FixedAssetsCardPlanRows(0).KeyTax / 100 / 4

                Dim _DateFrom As DateTime = _FixedAssetsCardPlanRows_1.DateFrom
                Dim _DateTo As DateTime = New Date(Now.Year, 12, 31)
                Dim _RowIndex As Long = _FixedAssetsCardPlanRows_1.RowIndex

                ' This takes the first month of the quarter that holds the partial row's start.
                ' Month 5 gives ((5 - 1) \ 3) * 3 + 1 = 4, and integer division keeps the result
                ' on 1, 4, 7 or 10.
                Dim _BegDate As Date = New Date(_DateFrom.Year, ((_DateFrom.Month - 1) \ 3) * 3 + 1, 1)
                Dim _newdtfrom As Date = _DateFrom

                ' _BegDate is the first day of the partial row's calendar quarter, so the first
                ' new row ends at that quarter's end, as in activation, even when the partial row
                ' began in the quarter's second or third month.
                Dim _EndDate As Date = New Date(_BegDate.Year, _BegDate.Month, 1)
                _EndDate = _EndDate.AddMonths(3)
                _EndDate = _EndDate.AddDays(-1)

                ' The loop stops once a row's end passes 31 December of the current year, so a row
                ' for the next year's first quarter is the last one made.
                Do
                    Dim _newRow As New FixedAssetsCardPlanRows(_ocur.Session)
                    With _newRow
                        .FixedAssetsCard = _FixedAssetsCard
                        .RowIndex = _RowIndex
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                        .DateFrom = _newdtfrom
                        .DateTo = _EndDate
                        .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .KeyACC = _FixedAssetsCardPlanRows_1.KeyACC
                        .KeyTax = _FixedAssetsCardPlanRows_1.KeyTax
                        .SalvageHUF = _FixedAssetsCardPlanRows_1.SalvageHUF
                    End With
                    _RowIndex += 1
                    _BegDate = _EndDate
                    _newdtfrom = _EndDate.AddDays(1)
                    _EndDate = New Date(_newdtfrom.Year, _newdtfrom.Month, 1)
                    _EndDate = _EndDate.AddMonths(3)
                    _EndDate = _EndDate.AddDays(-1)

                    _ACollection_NEW.Add(_newRow)
                Loop Until _DateTo < _BegDate

                ' The starting balances are those the partial row began from: its netto plus its
                ' charge, on each side.
                Dim _BallanceNettoHUFACC As Double = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC + _FixedAssetsCardPlanRows_1.DecrepationHUFACC
                Dim _BallanceNettoHUFTAX As Double = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX + _FixedAssetsCardPlanRows_1.DecrepationHUFTAX
                Dim _BallanceBruttoHUF As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance
                For i As Integer = 0 To _ACollection_NEW.Count - 1
                    Dim _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows = TryCast(_ACollection_NEW(i), FixedAssetsCardPlanRows)
                    With _FixedAssetsCardPlanRows
                        ' The divisor is the length of the calendar quarter the row ends with, so
                        ' a first row from a mid-quarter start is prorated, as monthly and yearly
                        ' rows are.
                        Dim _YearDayCount As Long = DateDiff(DateInterval.Day, .DateTo.AddDays(1).AddMonths(-3), .DateTo) + 1
                        ' Example: a first row from 1 May to 30 June has 61 days in the 91-day
                        ' quarter, so 60,000 * 61 / 91 = 40,219.78, rounded to 40,220.
                        .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                        .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                        .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                        .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                        '' ACC
                        If _BallanceNettoHUFACC <> 0 Then
                            ' The salvage limit works as in the monthly rebuild. The charge
                            ' shrinks so that netto equals SalvageHUF, and the side is then marked
                            ' finished.
                            If _BallanceNettoHUFACC - .DecrepationHUFACC <= .SalvageHUF Then
                                .DecrepationHUFACC = _BallanceNettoHUFACC - .SalvageHUF
                                .NettoHUFBallanceACC = .SalvageHUF
                                _BallanceNettoHUFACC = 0
                                .DayCountACC = Math.Round(.DecrepationHUFACC / .DayDecrepationACC)
                            Else
                                .NettoHUFBallanceACC = _BallanceNettoHUFACC - .DecrepationHUFACC
                            End If
                        Else
                            .NettoHUFBallanceACC = .SalvageHUF
                            .DayDecrepationACC = 0
                            .DecrepationHUFACC = 0
                            .DayCountACC = 0
                        End If
                        '' TAX
                        If _BallanceNettoHUFTAX <> 0 Then
                            If _BallanceNettoHUFTAX - .DecrepationHUFTAX <= 0 Then
                                .DecrepationHUFTAX = _BallanceNettoHUFTAX
                                .NettoHUFBallanceTAX = 0
                                _BallanceNettoHUFTAX = 0
                                .DayCountTAX = Math.Round(.DecrepationHUFTAX / .DayDecrepationTAX)
                            Else
                                .NettoHUFBallanceTAX = _BallanceNettoHUFTAX - .DecrepationHUFTAX
                            End If
                        Else
                            .NettoHUFBallanceTAX = 0
                            .DayDecrepationTAX = 0
                            .DecrepationHUFTAX = 0
                            .DayCountTAX = 0
                        End If

                        .BruttoHUF = 0
                        .BruttoHUFBallance = _BallanceBruttoHUF

                    End With

                    ' The running balances move forward as in the other passes. A finished
                    ' accounting side is not restarted by the salvage netto.
                    If (_FixedAssetsCardPlanRows.NettoHUFBallanceACC <> 0) And (_BallanceNettoHUFACC <> 0) Then _BallanceNettoHUFACC = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
                    If (_FixedAssetsCardPlanRows.NettoHUFBallanceTAX <> 0) Then _BallanceNettoHUFTAX = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
                    _BallanceBruttoHUF = _FixedAssetsCardPlanRows.BruttoHUFBallance
                Next

            Case eFixedAssetsPeriod.eYear
                '' Éves amortizáció
                _FixedAssetsCardPlanRows_1 = _FixedAssetsCard.FixedAssetsCardPlanRows(_FixedAssetsCard.FixedAssetsCardPlanRows.Count - 2)

                _ACollection_NEW = New ArrayList

                '' Visszamaradó éév napjainak évhez viszonítása melyet elosztom a szorzott havi napokkal
                Dim _DecrepationHUFACC As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCard.FixedAssetsCardPlanRows(0).KeyACC / 100
                Dim _DecrepationHUFTAX As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance * _FixedAssetsCard.FixedAssetsCardPlanRows(0).KeyTax / 100

                Dim _DateFrom As DateTime = _FixedAssetsCardPlanRows_1.DateFrom
                Dim _YearDayBallance As Long = DateDiff(DateInterval.Day, _DateFrom, New Date(Now.Year, 12, 31))
                Dim _RowIndex As Long = _FixedAssetsCardPlanRows_1.RowIndex

                ' _cYear drives the loop as in activation: one row per calendar year from the
                ' partial row's start year through the current year.
                Dim _cYear As Long = _DateFrom.Year
                Dim _BegDate As Date = _DateFrom
                Dim _EndDate As New Date(_cYear + 1, 1, 1)
                _EndDate = _EndDate.AddDays(-1)

                Do
                    Dim _newRow As New FixedAssetsCardPlanRows(_ocur.Session)
                    With _newRow
                        .FixedAssetsCard = _FixedAssetsCard
                        .RowIndex = _RowIndex
                        .FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eNormal
                        .DateFrom = _BegDate
                        .DateTo = _EndDate
                        .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo) + 1
                        .KeyACC = _FixedAssetsCard.FixedAssetsCardPlanRows(0).KeyACC
                        .KeyTax = _FixedAssetsCard.FixedAssetsCardPlanRows(0).KeyTax
                        .SalvageHUF = _FixedAssetsCardPlanRows_1.SalvageHUF
                    End With
                    _RowIndex += 1
                    _cYear += 1
                    _BegDate = _EndDate.AddDays(1)
                    _EndDate = New Date(_BegDate.Year + 1, 1, 1)
                    _EndDate = _EndDate.AddDays(-1)

                    _ACollection_NEW.Add(_newRow)

                Loop Until Now.Year < _cYear

                Dim _BallanceNettoHUFACC As Double = _FixedAssetsCardPlanRows_1.NettoHUFBallanceACC + _FixedAssetsCardPlanRows_1.DecrepationHUFACC
                Dim _BallanceNettoHUFTAX As Double = _FixedAssetsCardPlanRows_1.NettoHUFBallanceTAX + _FixedAssetsCardPlanRows_1.DecrepationHUFTAX
                Dim _BallanceBruttoHUF As Double = _FixedAssetsCardPlanRows_1.BruttoHUFBallance
                For i As Integer = 0 To _ACollection_NEW.Count - 1
                    Dim _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows = TryCast(_ACollection_NEW(i), FixedAssetsCardPlanRows)
                    With _FixedAssetsCardPlanRows
                        ' The divisor is the full length of DateFrom's year, so a first row that
                        ' starts mid-year is scaled by its own days. Example: 200 days of a
                        ' 365-day year gives 240,000 * 200 / 365 = 131,506.85, rounded to 131,507.
                        Dim _YearDayCount As Long = DateDiff(DateInterval.Day, New Date(.DateFrom.Year, 1, 1), New Date(.DateFrom.Year, 12, 31)) + 1
                        .DecrepationHUFACC = Math.Round(_DecrepationHUFACC * .DayCountACC / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                        .DecrepationHUFTAX = Math.Round(_DecrepationHUFTAX * .DayCountTAX / _YearDayCount, 0, MidpointRounding.AwayFromZero)
                        .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
                        .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)

                        '' ACC
                        If _BallanceNettoHUFACC <> 0 Then
                            ' The limits are the same as in the monthly and quarterly rebuilds:
                            ' salvage value for accounting and zero for tax.
                            If _BallanceNettoHUFACC - .DecrepationHUFACC <= .SalvageHUF Then
                                .DecrepationHUFACC = _BallanceNettoHUFACC - .SalvageHUF
                                .NettoHUFBallanceACC = .SalvageHUF
                                _BallanceNettoHUFACC = 0
                                .DayCountACC = Math.Round(.DecrepationHUFACC / .DayDecrepationACC)
                            Else
                                .NettoHUFBallanceACC = _BallanceNettoHUFACC - .DecrepationHUFACC
                            End If
                        Else
                            .NettoHUFBallanceACC = .SalvageHUF
                            .DayDecrepationACC = 0
                            .DecrepationHUFACC = 0
                            .DayCountACC = 0
                        End If
                        '' TAX
                        If _BallanceNettoHUFTAX <> 0 Then
                            If _BallanceNettoHUFTAX - .DecrepationHUFTAX <= 0 Then
                                .DecrepationHUFTAX = _BallanceNettoHUFTAX
                                .NettoHUFBallanceTAX = 0
                                _BallanceNettoHUFTAX = 0
                                .DayCountTAX = Math.Round(.DecrepationHUFTAX / .DayDecrepationTAX)
                            Else
                                .NettoHUFBallanceTAX = _BallanceNettoHUFTAX - .DecrepationHUFTAX
                            End If
                        Else
                            .NettoHUFBallanceTAX = 0
                            .DayDecrepationTAX = 0
                            .DecrepationHUFTAX = 0
                            .DayCountTAX = 0
                        End If

                        .BruttoHUF = 0
                        .BruttoHUFBallance = _BallanceBruttoHUF

                    End With

                    ' Balance carry-over follows the same rule as everywhere else in the class.
                    If (_FixedAssetsCardPlanRows.NettoHUFBallanceACC <> 0) And (_BallanceNettoHUFACC <> 0) Then _BallanceNettoHUFACC = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
                    If (_FixedAssetsCardPlanRows.NettoHUFBallanceTAX <> 0) Then _BallanceNettoHUFTAX = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
                    _BallanceBruttoHUF = _FixedAssetsCardPlanRows.BruttoHUFBallance
                Next

        End Select
        ' The terminate row and the partial row, taken before the new rows joined the card's rows,
        ' are removed only after their values have been read above.

        _ocur.Delete(ACollection)
        ' Clearing IsTerminal lets the terminate action run on this card again. DateTerminal and
        ' the reason on the card are not changed here.
        _FixedAssetsCard.IsTerminal = False
        _ocur.CommitChanges()
    End Sub

    ''' <summary>
    ''' Reshapes a just-activated plan for a card that already has a depreciation history. Rows
    ''' ending before the day before DateOpen are deleted. The first remaining periodic row becomes
    ''' one row from activation to its own end that carries all depreciation up to AmountHUFOpen,
    ''' and later rows are renumbered and rebalanced from there. The activation row is left
    ''' unchanged.
    ''' </summary>
    Private Sub RegenerateReceivedFromAnotherSystem(ByVal _ocur As XPObjectSpace, ByVal _FixedAssetsCard As FixedAssetsCard)
        Dim _FixedAssetsCardPlanRowsCollection As New XPCollection(Of FixedAssetsCardPlanRows)(_ocur.Session, CriteriaOperator.Parse("FixedAssetsCard=?", _FixedAssetsCard))
        ' After sorting, index 0 is the activation row and the periodic rows follow in plan order,
        ' which the split below relies on.
        _FixedAssetsCardPlanRowsCollection.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        _FixedAssetsCardPlanRowsCollection(0).IsModified = True 'Hogy menjen vissza a Serverre

        Dim _ACollectionTemp As New ArrayList
        Dim _ACollection As New ArrayList
        ' The cutoff is the day before DateOpen. A row ending on that day or later is kept and
        ' reshaped, and an earlier one is deleted.
        Dim _SubstractDate As DateTime = _FixedAssetsCard.DateOpen.AddDays(-1)
        For Each _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows In _FixedAssetsCardPlanRowsCollection
            ' The activation row is left out of both lists, so it is neither deleted nor reshaped.
            If _FixedAssetsCardPlanRows.FixedAssetsCardPlanRowsType <> eFixedAssetsCardPlanRowsType.eActivated Then
                If Not _FixedAssetsCardPlanRows.DateTo < _SubstractDate Then
                    _ACollection.Add(_FixedAssetsCardPlanRows)
                Else
                    _ACollectionTemp.Add(_FixedAssetsCardPlanRows)
                End If
            End If
        Next

        ' The first kept row becomes the opening row. This needs at least one periodic row ending
        ' on or after the cutoff.
        Dim _FixedAssetsCardPlanRows_Storno As FixedAssetsCardPlanRows = TryCast(_ACollection(0), FixedAssetsCardPlanRows)

        With _FixedAssetsCardPlanRows_Storno
            .DateFrom = _FixedAssetsCard.DateActivation
            ' Here the day count is the plain difference, without the added day used elsewhere: a
            ' row from the 1st to the 10th gives 9.
            .DayCountACC = DateDiff(DateInterval.Day, .DateFrom, .DateTo)
            .DayCountTAX = DateDiff(DateInterval.Day, .DateFrom, .DateTo)
            ' Both netto balances become the opening amount, and the charge is everything
            ' depreciated before it. Example: gross 1,000,000 and AmountHUFOpen 700,000 give a
            ' charge of 300,000 and netto 700,000 on both sides.
            .NettoHUFBallanceACC = _FixedAssetsCard.AmountHUFOpen
            .NettoHUFBallanceTAX = _FixedAssetsCard.AmountHUFOpen
            .DecrepationHUFACC = _FixedAssetsCard.AmountHUFBrutto - _FixedAssetsCard.AmountHUFOpen
            .DecrepationHUFTAX = _FixedAssetsCard.AmountHUFBrutto - _FixedAssetsCard.AmountHUFOpen
            ' The daily rate spreads that lump charge over the row's days, so it can be far above
            ' the rate of a normal period.
            .DayDecrepationACC = Math.Round(.DecrepationHUFACC / .DayCountACC, 2, MidpointRounding.AwayFromZero)
            .DayDecrepationTAX = Math.Round(.DecrepationHUFTAX / .DayCountTAX, 2, MidpointRounding.AwayFromZero)
            ' RowIndex 2 places this row right after the activation row. Later kept rows are
            ' renumbered from 3.
            .RowIndex = 2
            .IsModified = True
        End With

        Dim _RowIndex As Long = (TryCast(_ACollection(0), FixedAssetsCardPlanRows)).RowIndex
        ' The running balances start at the opening amount just written into the first kept row.
        Dim _BallanceNettoHUFACC As Double = (TryCast(_ACollection(0), FixedAssetsCardPlanRows)).NettoHUFBallanceACC
        Dim _BallanceNettoHUFTAX As Double = (TryCast(_ACollection(0), FixedAssetsCardPlanRows)).NettoHUFBallanceTAX
        ' Later rows keep their existing charges, and only their netto balances are recomputed,
        ' with the same salvage and zero limits as elsewhere. Each RowIndex becomes i + 2, so the
        ' second kept row gets 3.
        For i As Integer = 1 To _ACollection.Count - 1
            Dim _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows = TryCast(_ACollection(i), FixedAssetsCardPlanRows)
            With _FixedAssetsCardPlanRows
                .RowIndex = i + 2

                '' ACC
                If _BallanceNettoHUFACC <> 0 Then
                    ' Example: an opening netto of 700,000 with rows charging 240,000 leaves
                    ' 460,000 and then 220,000. With salvage 20,000, a third row gets only 200,000
                    ' and netto 20,000.
                    If _BallanceNettoHUFACC - .DecrepationHUFACC <= .SalvageHUF Then
                        .DecrepationHUFACC = _BallanceNettoHUFACC - .SalvageHUF
                        .NettoHUFBallanceACC = .SalvageHUF
                        _BallanceNettoHUFACC = 0
                        .DayCountACC = Math.Round(.DecrepationHUFACC / .DayDecrepationACC)
                    Else
                        .NettoHUFBallanceACC = _BallanceNettoHUFACC - .DecrepationHUFACC
                    End If
                Else
                    .NettoHUFBallanceACC = .SalvageHUF
                    .DayDecrepationACC = 0
                    .DecrepationHUFACC = 0
                    .DayCountACC = 0
                End If
                '' TAX
                If _BallanceNettoHUFTAX <> 0 Then
                    If _BallanceNettoHUFTAX - .DecrepationHUFTAX <= 0 Then
                        .DecrepationHUFTAX = _BallanceNettoHUFTAX
                        .NettoHUFBallanceTAX = 0
                        _BallanceNettoHUFTAX = 0
                        .DayCountTAX = Math.Round(.DecrepationHUFTAX / .DayDecrepationTAX)
                    Else
                        .NettoHUFBallanceTAX = _BallanceNettoHUFTAX - .DecrepationHUFTAX
                    End If
                Else
                    .NettoHUFBallanceTAX = 0
                    .DayDecrepationTAX = 0
                    .DecrepationHUFTAX = 0
                    .DayCountTAX = 0
                End If
            End With
            ' The running balances carry forward as in the generation passes, so a side that is
            ' finished stays finished.
            If (_FixedAssetsCardPlanRows.NettoHUFBallanceACC <> 0) And (_BallanceNettoHUFACC <> 0) Then _BallanceNettoHUFACC = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
            If (_FixedAssetsCardPlanRows.NettoHUFBallanceTAX <> 0) Then _BallanceNettoHUFTAX = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
        Next

        ' Only the rows ending before the cutoff are deleted. The reshaped rows stay and are saved
        ' by the same commit.
        _ocur.Delete(_ACollectionTemp)
        _ocur.CommitChanges()
    End Sub

    ''' <summary>
    ''' Cancels the accept of the year-opening popup when TargetYear is not later than the year of
    ''' the time GeneralFunction.GetSQLTime gives. Example: with a current year Y, a target of Y is
    ''' refused, and Y + 1 goes on to aFixedAssetsCard_OpenYear_Execute.
    ''' </summary>
    Private Sub FixedAssetsCard_OpenYear_PopUp_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim _SQLDateTime As Long = GeneralFunction.GetSQLTime(TryCast(View.ObjectSpace, XPObjectSpace).Session).Year
        ' View here is the popup's detail view, so its first selected object is the popup object.
        ' Any other object leaves e.Cancel unset and the accept goes ahead.
        Dim _FixedAssetsCard_OpenYear_PopUp As FixedAssetsCard_OpenYear_PopUp = TryCast(View.SelectedObjects(0), FixedAssetsCard_OpenYear_PopUp)

        If Not _FixedAssetsCard_OpenYear_PopUp Is Nothing Then
            If _FixedAssetsCard_OpenYear_PopUp.TargetYear <= _SQLDateTime Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

End Class
