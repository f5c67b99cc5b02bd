' Handles asset-handling and late-charge actions on views of AssetsPCIRows, AssetsPCIHeader and
' PCIGroup objects. The handling action walks the rows of the detail view's nested list. For each
' customer and document it finds earlier AssetsHandling records, and once the due date plus a
' toleration day count has passed it deactivates them and creates a new one, committing through
' its own UnitOfWork in batches of 1000. The late-charges popup finds the invoice behind the
' selection, rebuilds its LateCharges rows through CreateLateCharges, commits, and shows those
' rows newest first. CreateLateCharges builds one row per day from the due date to the close date,
' places later payments on matching days and accumulates daily interest on a running capital
' balance, while CreateLateCharges_BAD derives each day's row from the previous one and also
' tracks costs and DEV amounts.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.[Module]
Imports DevExpress.Data.Filtering
Imports System.Linq
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors

Partial Public Class AssetsPCIVC
  Inherits ViewController

  ''' <summary>
  ''' Opens the attachment view for the first selected row, keyed by its CustomersFrom, Customers
  ''' and ConnectInfo. Only the first selected object is used, and the selection is taken to be an
  ''' AssetsPCIRows.
  ''' </summary>
  Private Sub aViewAttachments_AssetsHandling_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewAttachments_AssetsHandling.Execute
    If View.SelectedObjects.Count > 0 Then
      Dim _AssetsPCIRows As AssetsPCIRows
      _AssetsPCIRows = TryCast(View.SelectedObjects(0), AssetsPCIRows)
      Dim _CustomersFrom As CustomersFrom
      _CustomersFrom = _AssetsPCIRows.CustomersFrom
      Dim _Customers As Customers
      _Customers = _AssetsPCIRows.Customers
      Dim _ConnectInfo As String
      _ConnectInfo = _AssetsPCIRows.ConnectInfo
      ViewAttachments.ViewAttachments(CType(View.ObjectSpace, XPObjectSpace), Frame, _CustomersFrom, _Customers, _ConnectInfo, "", Nothing)
    Else
      ' An empty selection raises a user-facing exception instead of opening anything.
      Throw New UserFriendlyException("Nincs kiválasztott elem.")
    End If
  End Sub

  ''' <summary>
  ''' Needs a DetailView whose header is the first selected object and which has an "AssetsPCIRows"
  ''' item that is a ListPropertyEditor. All writes go through a separate UnitOfWork, so the view
  ''' only shows the new records after the refresh at the end.
  ''' </summary>
  Private Sub aCreateAssetsHandling_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateAssetsHandling.Execute
    Dim _XPObjectSpace As XPObjectSpace
    _XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim _Session As UnitOfWork
    ' The new UnitOfWork shares the view's data layer but not its objects, so Customers and
    ' CustomersFrom are fetched again by key before they are used in criteria.
    _Session = New UnitOfWork(_XPObjectSpace.Session.DataLayer)
    Dim _AssetsPCIHeader As AssetsPCIHeader
    _AssetsPCIHeader = TryCast(View.SelectedObjects(0), AssetsPCIHeader)
    Dim _ListPropertyEditor As ListPropertyEditor
    _ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("AssetsPCIRows"), ListPropertyEditor)
    Dim _AssetsPCIRows As AssetsPCIRows
    Dim _AssetsHandling As AssetsHandling
    Dim _AssetsHandlingTemp As AssetsHandling
    Dim _AssetsHandlingColl As XPCollection(Of AssetsHandling)
    Dim _AssetsHandlingParameter As AssetsHandlingParameter
    Dim _InvoiceHeader As InvoiceHeader
    Dim _Index As Int64 = 0
    Dim _QueueIndex As Int64 = 1
    ' Uses the database server's time, cut to the date, so the toleration checks ignore the time
    ' of day and the client clock.
    Dim _Now As Date = GeneralFunction.GetSQLTime(_XPObjectSpace.Session).Date
    Dim _Customers As Customers
    Dim _CustomersFrom As CustomersFrom
    ' Progress events: the total is the row count, and DoWork is raised once per row further down.
    RaiseEvent InitWork(1, 1, _ListPropertyEditor.ListView.CollectionSource.List.Count)
    For Each _AssetsPCIRows In _ListPropertyEditor.ListView.CollectionSource.List
      _Index = _Index + 1
      ' The stage index is reset for each row, so the starting value of 1 at the declaration is
      ' never used.
      _QueueIndex = 0
      _Customers = _Session.GetObjectByKey(Of Customers)(_AssetsPCIRows.Customers.Oid)
      _CustomersFrom = _Session.GetObjectByKey(Of CustomersFrom)(_AssetsPCIRows.CustomersFrom.Oid)
      ' Earlier handling records for the same customer, source and document number (the row's
      ' ConnectInfo). They are sorted by QueueIndex descending, so the first item holds the
      ' highest stage.
      _AssetsHandlingColl = New XPCollection(Of AssetsHandling)(_Session, CriteriaOperator.Parse("Customers=? And CustomersFrom=? And DocumentNumber=?", _Customers, _CustomersFrom, _AssetsPCIRows.ConnectInfo))
      _AssetsHandlingColl.Sorting.Add(New SortProperty("QueueIndex", DevExpress.Xpo.DB.SortingDirection.Descending))
      ' Reads only the first item, the highest existing QueueIndex. Example: records with indexes
      ' 0 and 1 give 1. With no records the value stays 0.
      For Each _AssetsHandlingTemp In _AssetsHandlingColl
        _QueueIndex = _AssetsHandlingTemp.QueueIndex
        Exit For
      Next
      ' The toleration days come from the parameter of the row's CustomersFrom. Without one, the
      ' row is only counted and nothing is created.
      _AssetsHandlingParameter = _Session.FindObject(Of AssetsHandlingParameter)(CriteriaOperator.Parse("CustomersFrom=?", _CustomersFrom))
      RaiseEvent DoWork()
      If _AssetsHandlingParameter IsNot Nothing Then
        ' A record is created only at stage 0 once TolerationDay1 days have passed since
        ' DatePayment, or at stage 1 once TolerationDay2 days have passed. Example: due on the 1st
        ' with TolerationDay1 = 5 and no earlier record, it is created from the 6th on. Stage
        ' values above 1 match neither branch.
        If (_QueueIndex = 0 And _Now >= _AssetsPCIRows.DatePayment.Date.AddDays(_AssetsHandlingParameter.TolerationDay1)) Or (_QueueIndex = 1 And _Now >= _AssetsPCIRows.DatePayment.Date.AddDays(_AssetsHandlingParameter.TolerationDay2)) Then
          ' Earlier records for the document are switched off, so the new record is the only
          ' active one.
          For Each _AssetsHandlingTemp In _AssetsHandlingColl
            _AssetsHandlingTemp.IsActive = False
          Next
          _AssetsHandling = New AssetsHandling(_Session)
          ' The new record takes the stage found above, not that stage plus one. The linked
          ' invoice's status may override it below.
          _AssetsHandling.QueueIndex = _QueueIndex
          _AssetsHandling.AmountDEV_Account = _AssetsPCIRows.AmountDEV_Account
          _AssetsHandling.AmountHUF_Account = _AssetsPCIRows.AmountHUF_Account
          _AssetsHandling.BalanceDEV = _AssetsPCIRows.BallanceDEV
          _AssetsHandling.BalanceHUF = _AssetsPCIRows.BallanceHUF
          _AssetsHandling.CustomersFrom = _CustomersFrom
          _AssetsHandling.Customers = _Customers
          _AssetsHandling.DateClose = _AssetsPCIRows.AssetsPCIHeader.DateClose
          _AssetsHandling.DatePayment = _AssetsPCIRows.DatePayment
          _AssetsHandling.DateExecution = _AssetsPCIHeader.DateExecution
          _AssetsHandling.DocumentNumber = _AssetsPCIRows.ConnectInfo
          _AssetsHandling.DateCreated = _AssetsPCIRows.DateCreated
          _AssetsHandling.IsActive = True

          ' Customers not flagged IsAssetsHandling get NoAssetsHandling set on the new record.
          If _AssetsPCIRows.Customers.IsAssetsHandling = True Then
            'Ez új rekord - Ő a felügyelet alatt áll
            'Marad minden úgy, ahogyan van.
          Else
            'Itt a múltbeli adat - A rögzítg miatt a 2. fázisra kerül.

            _AssetsHandling.NoAssetsHandling = True
          End If

          ' The invoice is matched by the same three keys. If its handling status has a QueueIndex
          ' above 0, that value replaces the stage.
          _InvoiceHeader = _Session.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and DocumentNumber=?", _CustomersFrom, _Customers, _AssetsHandling.DocumentNumber))
          _AssetsHandling.InvoiceHeader = _InvoiceHeader
          If _AssetsHandling.InvoiceHeader IsNot Nothing Then
            If _AssetsHandling.InvoiceHeader.AssetsHandlingStatus IsNot Nothing Then
              If _AssetsHandling.InvoiceHeader.AssetsHandlingStatus.QueueIndex > 0 Then
                _AssetsHandling.QueueIndex = _AssetsHandling.InvoiceHeader.AssetsHandlingStatus.QueueIndex
              End If
            End If
          End If
        End If
      End If

      ' Commits every 1000 rows so the unit of work does not keep all pending records until the
      ' end. The rest are committed after the loop.
      If _Index Mod 1000 = 0 Then
        _Session.CommitChanges()
      End If
    Next
    _Session.CommitChanges()
    RaiseEvent FinalWork()
    ' Refreshes the view so records written through the separate UnitOfWork show up, but only
    ' while the refresh action is enabled.
    If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
      Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End If
  End Sub

  ''' <summary>
  ''' Builds the popup's LateCharges list in a fresh object space. The rebuild itself goes through
  ''' the current view's session. The PCIGroup delayed-pay list uses the current time as the close
  ''' date; every other view uses the selected row's header DateClose.
  ''' </summary>
  Private Sub aViewLateCharges_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aViewLateCharges.CustomizePopupWindowParams
    Dim _XPObjectSpace As XPObjectSpace
    _XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
    Dim _XPObjectSpace_PCI As XPObjectSpace
    _XPObjectSpace_PCI = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim _CollectionSource As CollectionSource
    _CollectionSource = New CollectionSource(_XPObjectSpace, GetType(LateCharges))
    If View.Id = "PCIGroup_ListView_DelayedPay" Then
      Dim _PCIGroup As PCIGroup
      _PCIGroup = TryCast(View.SelectedObjects(0), PCIGroup)
      ' When the selection is not a PCIGroup, no view is assigned to the popup.
      If _PCIGroup IsNot Nothing Then
        Dim _InvoiceHeader As InvoiceHeader
        _InvoiceHeader = _PCIGroup.InvoiceHeader
        If _InvoiceHeader IsNot Nothing Then
          ' CreateLateCharges works in its own UnitOfWork and commits there because the
          ' transaction flag is True. The commit on the view's object space follows it.
          CreateLateCharges(_XPObjectSpace_PCI.Session, _InvoiceHeader, Now(), True, True)
          _XPObjectSpace_PCI.CommitChanges()

          ' Setting the criterion inside Begin/EndUpdateCriteria reloads the list once. It keeps
          ' only this invoice's rows, and the sorting shows the latest day first.
          _CollectionSource.BeginUpdateCriteria()
          _CollectionSource.Criteria.Clear()
          _CollectionSource.Criteria("First") = CriteriaOperator.Parse("InvoiceHeader.Oid=?", _InvoiceHeader.Oid)
          _CollectionSource.EndUpdateCriteria()
          _CollectionSource.Sorting.Clear()
          _CollectionSource.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Descending))

          ' Assigning e.View is what gives the popup its content.
          e.View = Application.CreateListView("LateCharges_ListView_Info", _CollectionSource, False)
        Else
          Throw New UserFriendlyException("A kiválasztott elemhez nem tartozik számla.")
        End If
      End If
    Else
      ' Outside the PCIGroup list the selection is taken to be an AssetsPCIRows.
      If View.SelectedObjects.Count > 0 Then
        Dim _AssetsPCIRows As AssetsPCIRows
        _AssetsPCIRows = TryCast(View.SelectedObjects(0), AssetsPCIRows)
        Dim _CustomersFrom As CustomersFrom
        _CustomersFrom = _AssetsPCIRows.CustomersFrom
        Dim _Customers As Customers
        _Customers = _AssetsPCIRows.Customers
        Dim _ConnectInfo As String
        _ConnectInfo = _AssetsPCIRows.ConnectInfo
        Dim _DateClose As Date
        _DateClose = _AssetsPCIRows.AssetsPCIHeader.DateClose

        Dim _InvoiceHeader As InvoiceHeader
        ' DocumentNumber is matched against ConnectInfo, the same key the handling action uses to
        ' link records to invoices.
        _InvoiceHeader = _XPObjectSpace_PCI.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and DocumentNumber=?", _CustomersFrom, _Customers, _ConnectInfo))
        If _InvoiceHeader IsNot Nothing Then
          ' The header's DateClose is the last day for which rows are generated.
          CreateLateCharges(_XPObjectSpace_PCI.Session, _InvoiceHeader, _DateClose, True, True)
          _XPObjectSpace_PCI.CommitChanges()

          _CollectionSource.BeginUpdateCriteria()
          _CollectionSource.Criteria.Clear()
          _CollectionSource.Criteria("First") = CriteriaOperator.Parse("InvoiceHeader.Oid=?", _InvoiceHeader.Oid)
          _CollectionSource.EndUpdateCriteria()
          _CollectionSource.Sorting.Clear()
          _CollectionSource.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Descending))

          e.View = Application.CreateListView("LateCharges_ListView_Info", _CollectionSource, False)
        Else
          ' A row with no matching invoice gets a user-facing exception and no popup view.
          Throw New UserFriendlyException("A kiválasztott elemhez nem tartozik számla.")
        End If

      Else
        Throw New UserFriendlyException("Nincs kiválasztott elem.")
      End If
    End If
  End Sub

  Private Sub aViewLateCharges_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aViewLateCharges.Execute

  End Sub

  ''' <summary>
  ''' Rebuilds the invoice's LateCharges in a private UnitOfWork in five steps. It deletes the old
  ''' rows, sums the opening balance up to the due date, creates one row per day with its rate,
  ''' places later movements on their days, then runs a capital pass and an interest pass over the
  ''' rows in date order. Nothing is stored unless _WithTransaction is True.
  ''' </summary>
  Sub CreateLateCharges(_Session As Session, _pInvoiceHeader As InvoiceHeader, _pDateClose As Date, Optional _WithTransaction As Boolean = False, Optional _StatusBar As Boolean = False)
    Dim _Session1 As UnitOfWork
    _Session1 = New UnitOfWork(_Session.DataLayer)

    Dim _LateCharges As LateCharges

    Dim _ActualDate As Date
    ' Left at the default Date value. A MoneyRate whose DateTo equals it is treated as open-ended
    ' in the rate search.
    _ActualDate = Nothing


    Dim _pInvoiceHeader_Session1 As InvoiceHeader
    ' The invoice is loaded again inside the new unit of work, so the new rows reference an object
    ' from the same session.
    _pInvoiceHeader_Session1 = _Session1.GetObjectByKey(Of InvoiceHeader)(_pInvoiceHeader.Oid)


    Dim _DayCount As Int64

    Dim _LateChargesColl As XPCollection(Of LateCharges)

    ' A close date before the due date gives a day count of 0. The rows below always run
    ' forward from DatePayment. Example: due on the 10th, close on the 13th gives 3, so four
    ' rows (index 0 to 3) for the 10th to the 13th. A close date on the 7th gives 0, so only
    ' the row for the 10th is built.
    _DayCount = Math.Max(0L, DateDiff(DateInterval.Day, _pInvoiceHeader_Session1.DatePayment.Date, _pDateClose))
    Dim _DayIndex As Int64
    _DayIndex = 0

    Dim _FirstBalance As Double
    _FirstBalance = 0

    Dim _CurrentMoneyRate As MoneyRate
    _CurrentMoneyRate = Nothing
    Dim _MoneyRateColl As XPCollection(Of MoneyRate)
    ' All MoneyRate records are loaded once, ordered by DateFrom, and searched for each day.
    _MoneyRateColl = New XPCollection(Of MoneyRate)(_Session1)
    _MoneyRateColl.Sorting.Add(New SortProperty("DateFrom", DevExpress.Xpo.DB.SortingDirection.Ascending))

    Dim _ActualLateChargesCountMode As LateChargesCountMode
    _ActualLateChargesCountMode = Nothing

    Dim _CurrentLateCharges As LateCharges
    _CurrentLateCharges = Nothing

    ' Existing rows for the invoice are marked for deletion in this unit of work, so a commit
    ' replaces them instead of adding to them.
    _LateChargesColl = New XPCollection(Of LateCharges)(_Session1, CriteriaOperator.Parse("InvoiceHeader=?", _pInvoiceHeader_Session1.Oid))
    _Session1.Delete(_LateChargesColl)


    'Ügyfél - Célpartner, amely mentén a tételeket le kell gyűjteni
    'Megjeleníteni
    'Lekötésarányosba jelölőmező
    'Lekötésarányosnál, nincs esedékes pci díj és HUF

    Dim _PCIDetail As PCIDetail

    Dim _PCIDetailcollBALANCEHUF As XPCollection(Of PCIDetail)
    ' Opening balance: the HUF balances of this partner's movements for the document (PartnerType
    ' 0, account and late-charge types excluded) dated on or before the due date.
    _PCIDetailcollBALANCEHUF = New XPCollection(Of PCIDetail)(_Session1, CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=0 and ConnectInfo=? and MainType <>'01-Account' and MainType<>'06-Latecharge' and GetDate(DateExecution)<=?", _pInvoiceHeader_Session1.CustomersFrom, _pInvoiceHeader_Session1.Customers, _pInvoiceHeader_Session1.DocumentNumber, _pInvoiceHeader_Session1.DatePayment.Date))
    Dim _BalanceHUF As Double
    _BalanceHUF = 0
    For Each _PCIDetail In _PCIDetailcollBALANCEHUF
      _BalanceHUF = _BalanceHUF + _PCIDetail.BallanceHUF
    Next

    Dim _index As Int64
    ' The loop includes both ends, giving _DayCount + 1 rows.
    For _index = 0 To _DayCount
      _LateCharges = New LateCharges(_Session1)
      _LateCharges.InvoiceHeader = _pInvoiceHeader_Session1
      _LateCharges.DateExecution = DateAdd(DateInterval.Day, _index, _pInvoiceHeader_Session1.DatePayment.Date)
      If _index = 0 Then
        ' Example: gross total 100000 with earlier movements summing to -20000 gives a first-row
        ' debit of 80000. The first row never gets a rate.
        _LateCharges.DebitHUF = _pInvoiceHeader_Session1.TotalBruttoHUF + _BalanceHUF
      Else
        'Végig kell menni a tétel dátumától ahány nappal, és ki kell számolni, hogy az aktuális díj, milyen arányban fog változni
        'Normál esetben a Jegybankos irányár, 2 százaléka.

        'Partner esetén külön levonás kerülhet. Ez x százalék.
        If _pInvoiceHeader_Session1.Customers.LateChargesCountMode IsNot Nothing Then
          ' The mode is kept across days. The invoice-level mode is assigned after the
          ' customer-level one, so it wins when both are set.
          _ActualLateChargesCountMode = _pInvoiceHeader_Session1.Customers.LateChargesCountMode
        End If
        'Partner esetén külön levonás kerülhet. Ez x százalék.
        If _pInvoiceHeader_Session1.LateChargesCountMode IsNot Nothing Then
          _ActualLateChargesCountMode = _pInvoiceHeader_Session1.LateChargesCountMode
        End If

        'Jegybanki irányár keresés
        For Each _CurrentMoneyRate In _MoneyRateColl
          ' Picks the first rate, in DateFrom order, whose range covers the day, where a DateTo
          ' equal to the default date means no end. Every rate that does not match clears the
          ' variable, so it is Nothing when no rate matches.
          If _LateCharges.DateExecution.Date >= _CurrentMoneyRate.DateFrom.Date And (_CurrentMoneyRate.DateTo.Date = _ActualDate.Date Or _LateCharges.DateExecution.Date <= _CurrentMoneyRate.DateTo.Date) Then
            Exit For
          Else
            _CurrentMoneyRate = Nothing
          End If
        Next

        If _ActualLateChargesCountMode IsNot Nothing Then
          ' Fixed mode uses LCValue as a yearly percentage; LCValue 8 gives 0.08. Otherwise the
          ' rate is the key rate times LCValue; KeyValue 6.5 with LCValue 2 gives 0.13. Without
          ' any mode the multiplier is 2.
          If _ActualLateChargesCountMode.LCCountMode = eLCCountMode.eFix Then
            _LateCharges.CurrentLateChargesPercent = _ActualLateChargesCountMode.LCValue / 100
          Else
            If _CurrentMoneyRate IsNot Nothing Then
              _LateCharges.CurrentLateChargesPercent = (_CurrentMoneyRate.KeyValue / 100) * _ActualLateChargesCountMode.LCValue
            End If
          End If
        Else
          'Jegybanki irányár
          If _CurrentMoneyRate IsNot Nothing Then
            _LateCharges.CurrentLateChargesPercent = (_CurrentMoneyRate.KeyValue / 100) * 2
          End If
        End If

        ' A day with no matching rate gets 0, even in fixed mode.
        If _CurrentMoneyRate Is Nothing Then
          'Ha ez a dátum tervezett jövő aktualizálás a jegybanki irányárban, akkor...
          _LateCharges.CurrentLateChargesPercent = 0
        End If

      End If
      _LateChargesColl.Add(_LateCharges)
    Next

    'Ekkor már megvan az összes generált oszlop. Most van 2. lépés, mikor az összehangolás megtörténik
    _LateChargesColl.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))

    'Betölteni a rögzítési tételeket
    Dim _PCIDetail99 As PCIDetail
    _PCIDetail99 = Nothing


    Dim _PCIDetailColl99 As XPCollection(Of PCIDetail)
    ' Movements after the due date, filtered as in the opening balance. Each one is written onto
    ' the row with the same date; movements after the close date find no row.
    _PCIDetailColl99 = New XPCollection(Of PCIDetail)(_Session1, CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=0 and ConnectInfo=? and MainType <>'01-Account' and MainType<>'06-Latecharge' and GetDate(DateExecution)>?", _pInvoiceHeader_Session1.CustomersFrom, _pInvoiceHeader_Session1.Customers, _pInvoiceHeader_Session1.DocumentNumber, _pInvoiceHeader_Session1.DatePayment.Date))
    _PCIDetailColl99.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))

    For Each _PCIDetail99 In _PCIDetailColl99

      For Each _LateCharges In _LateChargesColl
        ' Values are assigned, not added, so with two movements on one date the one processed last
        ' is kept. Positive amounts go to DebitHUF, negative ones to CreditHUF as negatives.
        If _LateCharges.DateExecution.Date = _PCIDetail99.DateExecution.Date Then

          If _PCIDetail99.BallanceHUF > 0 Then
            'Terhelés
            _LateCharges.DebitHUF = _PCIDetail99.BallanceHUF
          Else
            'Jóváírás
            _LateCharges.CreditHUF = _PCIDetail99.BallanceHUF
          End If
          Exit For
        End If
      Next
    Next

    'Olyan mintha végig mennénk a napokon úgy, hogy az időközben változó díjtételeket is figyelembe vesszük. A cél a napi, aktuálisan jelentkező tőkeérték és kamatok kimutatása.

    Dim _index2 As Int64
    _index2 = 0
    Dim _SumHUF As Double
    Dim _TempHUF As Double
    Dim _DayHUF As Double
    _TempHUF = 0
    _SumHUF = 0
    _DayHUF = 0

    ' Capital pass: the first row's capital is its debit plus credit. Later days carry it forward
    ' and add only credits. Example: 80000 at the start with a credit of -30000 on day 3 gives
    ' 80000 for days 1–2 and 50000 from day 3 on.
    For Each _LateCharges In _LateChargesColl
      If _index2 = 0 Then
        _LateCharges.CapitalBalanceHUF = _LateCharges.DebitHUF + _LateCharges.CreditHUF
        _TempHUF = _LateCharges.CapitalBalanceHUF
      Else
        If _LateCharges.CreditHUF <> 0 Then
          _TempHUF = _TempHUF + _LateCharges.CreditHUF
        End If
        _LateCharges.CapitalBalanceHUF = _TempHUF
      End If
      _index2 = _index2 + 1
    Next

    _index2 = 0

    ' Interest pass: each day after the first accrues capital × percent / 365. The running sum
    ' goes to LateChargesBalanceHUF, and DebitHUF is replaced by the day's interest. Example:
    ' 50000 × 0.13 / 365 ≈ 17.81 per day.
    For Each _LateCharges In _LateChargesColl
      If _index2 = 0 Then
        'Nincs
      Else
        'Tőke alapú számítás. Figyelembe véve az adott napok számát
        _DayHUF = _LateCharges.CapitalBalanceHUF * _LateCharges.CurrentLateChargesPercent / 365
        _SumHUF = _SumHUF + _DayHUF
        _LateCharges.LateChargesBalanceHUF = _SumHUF
        _LateCharges.DebitHUF = _DayHUF
      End If
      _index2 = _index2 + 1
    Next


    ' Without _WithTransaction nothing is committed, and disposing the unit of work drops the
    ' built rows.
    If _WithTransaction Then
      _Session1.CommitChanges()
    End If
    _Session1.Dispose()
  End Sub

  ''' <summary>
  ''' Builds the rows one day at a time, each from the previous row, starting at the due date and
  ''' running until the close date, which is capped at the server's current date. It tracks HUF and
  ''' DEV capital, late charges and costs, and applies each movement to those balances in a fixed
  ''' order. It raises progress events when _StatusBar is True.
  ''' </summary>
  Sub CreateLateCharges_BAD(_Session As Session, _pInvoiceHeader As InvoiceHeader, _pDateClose As Date, Optional _WithTransaction As Boolean = False, Optional _StatusBar As Boolean = False)
    Dim _Session1 As UnitOfWork
    _Session1 = New UnitOfWork(_Session.DataLayer)

    Dim _LastLateCharges As LateCharges
    _LastLateCharges = Nothing

    Dim _LateCharges1 As LateCharges
    _LateCharges1 = Nothing

    Dim _ActualDate As Date
    _ActualDate = Nothing

    ' A missing invoice returns without changing anything.
    If _pInvoiceHeader Is Nothing Then
      Exit Sub
    End If


    Dim _pInvoiceHeader_Session1 As InvoiceHeader
    _pInvoiceHeader_Session1 = _Session1.GetObjectByKey(Of InvoiceHeader)(_pInvoiceHeader.Oid)

    Dim _LateChargesColl As XPCollection(Of LateCharges)
    _LateChargesColl = New XPCollection(Of LateCharges)(_Session1, CriteriaOperator.Parse("InvoiceHeader=?", _pInvoiceHeader_Session1.Oid))

    Dim _PCIDetail As PCIDetail

    Dim _PCIDetailColl As XPCollection(Of PCIDetail)
    ' Unlike CreateLateCharges, this takes movements of every date and keeps the late-charge type;
    ' only account types are excluded.
    _PCIDetailColl = New XPCollection(Of PCIDetail)(_Session1, CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=0 and ConnectInfo=? and MainType <>'01-Account'", _pInvoiceHeader_Session1.CustomersFrom, _pInvoiceHeader_Session1.Customers, _pInvoiceHeader_Session1.DocumentNumber))
    _PCIDetailColl.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))

    Dim _AssetsHandlingColl As XPCollection(Of AssetsHandling)
    _AssetsHandlingColl = New XPCollection(Of AssetsHandling)(_Session1, CriteriaOperator.Parse("InvoiceHeader=?", _pInvoiceHeader_Session1))

    ' Days after the server's current date are never generated.
    If _pDateClose.Date > GeneralFunction.GetSQLTime(_Session).Date Then
      _pDateClose = GeneralFunction.GetSQLTime(_Session).Date
    End If
    Dim _AssetsHandlingParameter As AssetsHandlingParameter
    _AssetsHandlingParameter = _Session1.FindObject(Of AssetsHandlingParameter)(CriteriaOperator.Parse("CustomersFrom=?", _pInvoiceHeader_Session1.CustomersFrom))

    If _LateChargesColl IsNot Nothing Then
      _Session1.Delete(_LateChargesColl)
    End If


    ' _LastLateCharges is always Nothing at this point. The due-date seed row always starts with
    ' the invoice's gross totals as capital and zero late-charge and cost balances.
    If _LastLateCharges Is Nothing Then
      _LastLateCharges = New LateCharges(_Session1)
      _LastLateCharges.InvoiceHeader = _pInvoiceHeader_Session1
      _LastLateCharges.DateExecution = _pInvoiceHeader_Session1.DatePayment.Date

      _LastLateCharges.CapitalBalanceHUF = _pInvoiceHeader_Session1.TotalBruttoHUF
      _LastLateCharges.CapitalBalanceDEV = _pInvoiceHeader_Session1.TotalBruttoDEV

      _LastLateCharges.LateChargesBalanceHUF = 0
      _LastLateCharges.LateChargesBalanceDEV = 0

      _LastLateCharges.CostBalanceHUF = 0
      _LastLateCharges.CostBalanceHUF = 0

      _LastLateCharges.DebitHUF = _pInvoiceHeader_Session1.TotalBruttoHUF
      _LastLateCharges.DebitDEV = _pInvoiceHeader_Session1.TotalBruttoDEV

      _LastLateCharges.CreditHUF = 0
      _LastLateCharges.CreditDEV = 0

      _LastLateCharges.CostNote = ""
      _LastLateCharges.CurrentLateChargesPercent = 0
    End If

    Dim _CurrentMoneyRate As MoneyRate
    _CurrentMoneyRate = Nothing
    Dim _MoneyRateColl As XPCollection(Of MoneyRate)
    _MoneyRateColl = New XPCollection(Of MoneyRate)(_Session1)
    If _MoneyRateColl IsNot Nothing Then
      _MoneyRateColl.Sorting.Add(New SortProperty("DateFrom", DevExpress.Xpo.DB.SortingDirection.Ascending))
    End If

    Dim _ActualLateChargesCountMode As LateChargesCountMode
    _ActualLateChargesCountMode = Nothing


    If _StatusBar Then
      ' The progress total is the number of days from the due date to the capped close date.
      RaiseEvent InitWork(1, 1, DateDiff(DateInterval.Day, _LastLateCharges.DateExecution, _pDateClose.Date))
    End If

    ' Example: due on the 10th, close on the 13th gives the seed row for the 10th plus rows for
    ' the 11th, 12th and 13th.
    While _LastLateCharges.DateExecution.Date < _pDateClose.Date
      If _StatusBar Then
        RaiseEvent DoWork()
      End If

      'Ha itt van egy rekord, akkor a mozgást nem kell tovább számolni, mert az majd a BEtelepülőnél lesz.
      'Baj lenne, ha a PCIDetailColl-t nem jól állítanánk be. Itt le kell ellenőrizni, hogy az betelepült sor után, ne legyen rövidítő mozgás.

      'Partner esetén külön levonás kerülhet. Ez x százalék.
      If _pInvoiceHeader_Session1.Customers.LateChargesCountMode IsNot Nothing Then
        _ActualLateChargesCountMode = _pInvoiceHeader_Session1.Customers.LateChargesCountMode
      End If
      'Partner esetén külön levonás kerülhet. Ez x százalék.
      If _pInvoiceHeader_Session1.LateChargesCountMode IsNot Nothing Then
        _ActualLateChargesCountMode = _pInvoiceHeader_Session1.LateChargesCountMode
      End If

      ' The rate mode and rate lookup below follow the same rules as in CreateLateCharges.
      _LateCharges1 = New LateCharges(_Session1)
      _LateCharges1.InvoiceHeader = _LastLateCharges.InvoiceHeader
      _LateCharges1.DateExecution = DateAdd(DateInterval.Day, 1, _LastLateCharges.DateExecution.Date)

      'Jegybanki irányár keresés
      For Each _CurrentMoneyRate In _MoneyRateColl
        If _LateCharges1.DateExecution.Date >= _CurrentMoneyRate.DateFrom.Date And (_CurrentMoneyRate.DateTo.Date = _ActualDate.Date Or _LateCharges1.DateExecution.Date <= _CurrentMoneyRate.DateTo.Date) Then
          Exit For
        Else
          _CurrentMoneyRate = Nothing
        End If
      Next

      If _ActualLateChargesCountMode IsNot Nothing Then
        If _ActualLateChargesCountMode.LCCountMode = eLCCountMode.eFix Then
          _LateCharges1.CurrentLateChargesPercent = _ActualLateChargesCountMode.LCValue / 100
        Else
          If _CurrentMoneyRate IsNot Nothing Then
            _LateCharges1.CurrentLateChargesPercent = (_CurrentMoneyRate.KeyValue / 100) * _ActualLateChargesCountMode.LCValue
          End If
        End If
      Else
        'Jegybanki irányár
        If _CurrentMoneyRate IsNot Nothing Then
          _LateCharges1.CurrentLateChargesPercent = (_CurrentMoneyRate.KeyValue / 100) * 2
        End If
      End If


      If _CurrentMoneyRate Is Nothing Then
        'Ha ez a dátum tervezett jövő aktualizálás a jegybanki irányárban, akkor...
        _LateCharges1.CurrentLateChargesPercent = 0
      End If

      ' Capital and cost balances carry over from the previous day. Interest for the day is
      ' accrued on the carried capital and added to the running late-charge balance.
      _LateCharges1.CapitalBalanceHUF = _LastLateCharges.CapitalBalanceHUF
      _LateCharges1.CapitalBalanceDEV = _LastLateCharges.CapitalBalanceDEV

      'Napok számányal kell osztani - 1 nap.
      _LateCharges1.DebitHUF = (_LateCharges1.CapitalBalanceHUF * _LateCharges1.CurrentLateChargesPercent) / 365
      _LateCharges1.DebitDEV = (_LateCharges1.CapitalBalanceDEV * _LateCharges1.CurrentLateChargesPercent) / 365

      _LateCharges1.LateChargesBalanceHUF = _LastLateCharges.LateChargesBalanceHUF + _LateCharges1.DebitHUF
      _LateCharges1.LateChargesBalanceDEV = _LastLateCharges.LateChargesBalanceDEV + _LateCharges1.DebitDEV

      _LateCharges1.CostBalanceHUF = _LastLateCharges.CostBalanceHUF
      _LateCharges1.CostBalanceDEV = _LastLateCharges.CostBalanceDEV

      _LateCharges1.CreditHUF = 0
      _LateCharges1.CreditDEV = 0

      _LateCharges1.CostNote = ""


      'Ha van költségként emelt összeg
      If _AssetsHandlingParameter IsNot Nothing Then
        ' Each handling record for this invoice dated this day adds Cost1HUF for stage 0 or
        ' Cost2HUF for stage 1 to the cost balance. Other stages add nothing.
        For Each _AssetsHandling As AssetsHandling In _AssetsHandlingColl
          If _AssetsHandling.DateExecution.Date = _LateCharges1.DateExecution.Date Then
            Select Case _AssetsHandling.QueueIndex
              Case 0
                _LateCharges1.CostBalanceHUF = _LateCharges1.CostBalanceHUF + _AssetsHandlingParameter.Cost1HUF
              Case 1
                _LateCharges1.CostBalanceHUF = _LateCharges1.CostBalanceHUF + _AssetsHandlingParameter.Cost2HUF
            End Select
          End If
        Next
      End If

      For Each _PCIDetail In _PCIDetailColl
        'Mivel itt minden dátum beletelepül, ezért van egy dátum. Egy dátumonként csak 1 mozgás van.
        If _PCIDetail.DateExecution.Date = _LateCharges1.DateExecution.Date Then
          'Ha a tőkesor tartozik, akkor lecsökkentjük, egyébként jóváírjuk.
          'Törlesztésnél csökkentjük
          If _PCIDetail.BallanceDEV <> 0 Then
            ' A DEV movement is added to the late-charge balance first. If that goes negative, the
            ' remainder is written back to the movement and the balance is set to 0. A negative
            ' remainder then lowers capital, which cannot go below 0.
            _LateCharges1.LateChargesBalanceDEV = _LateCharges1.LateChargesBalanceDEV + _PCIDetail.BallanceDEV
            If _LateCharges1.LateChargesBalanceDEV < 0 Then
              ' The movement objects belong to this unit of work, so these write-backs are saved
              ' together with the rows on commit.
              _PCIDetail.BallanceDEV = _LateCharges1.LateChargesBalanceDEV
              _LateCharges1.LateChargesBalanceDEV = 0
            End If
            If _PCIDetail.BallanceDEV < 0 Then
              _LateCharges1.CapitalBalanceDEV = _LateCharges1.CapitalBalanceDEV + _PCIDetail.BallanceDEV
              If _LateCharges1.CapitalBalanceDEV < 0 Then
                _LateCharges1.CapitalBalanceDEV = 0
              End If
            End If
          End If

          ' A negative HUF movement is used up in this order: cost, then late charges, then
          ' capital, each floored at 0 with the rest passed on. Example: cost 5000, late charges
          ' 2020 after the day's interest, capital 100000 and a payment of -10000 give 0, 0 and
          ' 97020. Positive HUF movements change nothing here.
          If _PCIDetail.BallanceHUF <> 0 Then
            'Mivel egyszerre történik a tartozik és a követel, így nem szabad a jvkk el eshet. Ugyanis annál a beérkező befizetés is egyből. csökkentené. Ezért a változó értékből kell kivonni.
            If _PCIDetail.BallanceHUF < 0 Then
              _LateCharges1.CostBalanceHUF = _LateCharges1.CostBalanceHUF + _PCIDetail.BallanceHUF
              If _LateCharges1.CostBalanceHUF < 0 Then
                _PCIDetail.BallanceHUF = _LateCharges1.CostBalanceHUF
                _LateCharges1.CostBalanceHUF = 0
              Else
                _PCIDetail.BallanceHUF = 0
              End If
            End If

            If _PCIDetail.BallanceHUF < 0 Then
              _LateCharges1.LateChargesBalanceHUF = _LateCharges1.LateChargesBalanceHUF + _PCIDetail.BallanceHUF
              If _LateCharges1.LateChargesBalanceHUF < 0 Then
                _PCIDetail.BallanceHUF = _LateCharges1.LateChargesBalanceHUF
                _LateCharges1.LateChargesBalanceHUF = 0
              Else
                _PCIDetail.BallanceHUF = 0
              End If
            End If

            If _PCIDetail.BallanceHUF < 0 Then
              _LateCharges1.CapitalBalanceHUF = _LateCharges1.CapitalBalanceHUF + _PCIDetail.BallanceHUF
              If _LateCharges1.CapitalBalanceHUF < 0 Then
                _LateCharges1.CapitalBalanceHUF = 0
              End If
            End If
          End If
        End If
      Next


      'Korrekció. Itt kell megállapítani, hogy a rögzítés hatására az összeg csökkent. Ez DEV-re, HUF-ra egyaránt. Nem csökkenhet mindkettő egyszerre, mert a pozitív egyenlegű tétel < 0 lesz, míg a negatív < 0 lesz. 
      If _LastLateCharges.LateChargesBalanceDEV + _LateCharges1.DebitDEV > _LateCharges1.LateChargesBalanceDEV Then
        _LateCharges1.CreditDEV = _LateCharges1.LateChargesBalanceDEV - _LastLateCharges.LateChargesBalanceDEV + _LateCharges1.DebitDEV * -1
      End If

      If _LastLateCharges.CapitalBalanceDEV > _LateCharges1.CapitalBalanceDEV Then
        _LateCharges1.CreditDEV = _LateCharges1.CreditDEV + (_LateCharges1.CapitalBalanceDEV - _LastLateCharges.CapitalBalanceDEV)
      End If

      ' Continuing the example: the previous 2000 plus 20 interest falls to 0, so CreditHUF is
      ' -2020. The capital drop below then adds -2980, giving -5000.
      If _LastLateCharges.LateChargesBalanceHUF + _LateCharges1.DebitHUF > _LateCharges1.LateChargesBalanceHUF Then
        _LateCharges1.CreditHUF = _LateCharges1.LateChargesBalanceHUF - _LastLateCharges.LateChargesBalanceHUF + _LateCharges1.DebitHUF * -1
      End If

      If _LastLateCharges.CapitalBalanceHUF > _LateCharges1.CapitalBalanceHUF Then
        _LateCharges1.CreditHUF = _LateCharges1.CreditHUF + (_LateCharges1.CapitalBalanceHUF - _LastLateCharges.CapitalBalanceHUF)
      End If

      ' The new row becomes the base for the next day.
      _LastLateCharges = _LateCharges1
    End While

    If _StatusBar Then
      RaiseEvent FinalWork()
    End If

    ' Changes, including the rewritten movement balances, are stored only when _WithTransaction is
    ' True.
    If _WithTransaction Then
      _Session1.CommitChanges()
    End If
  End Sub

End Class
