' Adds a popup action to RegistryHeader views that splits a telephone registry's gross total
' across phone numbers, then turns that split into financial rows and contract rows. When the
' popup opens, a RegistryTelephone row is found or created for the selected header for every
' Phones record. This happens in a separate object space, which is saved, and the rows are shown
' in a list filtered to that header. On accept, the popup rows are checked against the header's
' gross total and a technical contract is found or created. The header's financial and controlling
' rows are then rebuilt through Create_RRF_Row and Create_RRFC_Row, and a small net remainder is
' moved onto one controlling row.
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering

''' <summary>
''' Both handlers work only on the first selected RegistryHeader of the view.
''' </summary>
Public Class RegistryTelephoneVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New runs the parameterless constructor without virtual dispatch, so the action
        ' is built and registered before the controller is added to the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Friend WithEvents aControllRegistryTelephone As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aControllRegistryTelephone = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aControllRegistryTelephone
        '
        Me.aControllRegistryTelephone.AcceptButtonCaption = Nothing
        Me.aControllRegistryTelephone.CancelButtonCaption = Nothing
        Me.aControllRegistryTelephone.Caption = "aControll Registry Telephone"
        Me.aControllRegistryTelephone.Category = "aControllRegistryTelephone"
        Me.aControllRegistryTelephone.ConfirmationMessage = Nothing
        Me.aControllRegistryTelephone.Id = "aControllRegistryTelephone"
        Me.aControllRegistryTelephone.ImageName = Nothing
        Me.aControllRegistryTelephone.Shortcut = Nothing
        Me.aControllRegistryTelephone.Tag = Nothing
        Me.aControllRegistryTelephone.TargetObjectsCriteria = Nothing
        Me.aControllRegistryTelephone.TargetObjectType = GetType(AlroNix.Module.RegistryHeader)
        Me.aControllRegistryTelephone.TargetViewId = Nothing
        Me.aControllRegistryTelephone.ToolTip = Nothing
        Me.aControllRegistryTelephone.TypeOfView = Nothing

    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Must follow InitializeComponent, because the action lives in components, which
        ' InitializeComponent creates; without it the action is not registered.
        RegisterActions(components)
    End Sub

    Private Sub aControllRegistryTelephone_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aControllRegistryTelephone.CustomizePopupWindowParams
        ' A fresh object space keeps the rows built here apart from the calling view's unsaved
        ' changes; it is committed below so the popup list can load them.
        Dim ObjectSpace As XPObjectSpace = Application.CreateObjectSpace()
        Dim cs As CollectionSource = New CollectionSource(ObjectSpace, GetType(RegistryTelephone))


        ' The empty criteria string loads every Phones record in the session, so each opening of
        ' the popup covers all phones.
        Dim xpc As New DevExpress.Xpo.XPCollection(Of Phones)(DirectCast(ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace).Session, CriteriaOperator.Parse(""))
        ' GetObject brings the selected header into the new object space, so the criteria and
        ' references below use objects of the same space.
        Dim _RegistryHeader As RegistryHeader = ObjectSpace.GetObject(TryCast(Me.View.SelectedObjects.Item(0), RegistryHeader))
        Dim _RegistryTelephone As RegistryTelephone
        Dim _Phones As Phones
        ' Parameters are chosen by the header's CustomersFrom; if none exist, Nothing is stored on
        ' every row.
        Dim _telParam As RegistryTelephoneParameters = ObjectSpace.FindObject(Of RegistryTelephoneParameters)(CriteriaOperator.Parse("CustomersFrom.Oid=?", _RegistryHeader.CustomersFrom.Oid))
        For Each _Phones In xpc
            ' Find-or-create keyed on header plus UniqueObjects means reopening the popup reuses
            ' earlier rows instead of duplicating them; only key fields and parameters are
            ' reassigned, so amounts already entered are kept.
            _RegistryTelephone = ObjectSpace.FindObject(Of RegistryTelephone)(CriteriaOperator.Parse("RegistryHeader=? and UniqueObjects=?", _RegistryHeader, _Phones.UniqueObjects))
            If _RegistryTelephone Is Nothing Then
                _RegistryTelephone = ObjectSpace.CreateObject(Of RegistryTelephone)
            End If

            _RegistryTelephone.UniqueObjects = _Phones.UniqueObjects
            _RegistryTelephone.RegistryTelephoneParameters = _telParam
            _RegistryTelephone.RegistryHeader = _RegistryHeader

            cs.Add(_RegistryTelephone)
        Next
        ' Saving here lets the list view below read the rows from the database through the
        ' criteria.
        ObjectSpace.CommitChanges()

        cs.BeginUpdateCriteria()
        ' Restricts the list to rows of this header, including rows saved by earlier openings.
        cs.Criteria("ByTelephone") = CriteriaOperator.Parse("RegistryHeader.Oid=?", _RegistryHeader.Oid)
        cs.EndUpdateCriteria()

        ' Created as a root view over the collection source, so the popup edits the rows in the
        ' object space created above.
        e.View = Application.CreateListView("RegistryTelephone_ListView", cs, True)
    End Sub

    Private Sub aControllRegistryTelephone_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aControllRegistryTelephone.Execute
        ' Execute works in the calling view's object space; popup rows are read through _listView,
        ' and their references pass through GetObject before use.
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _RegistryHeader As RegistryHeader = TryCast(Me.View.SelectedObjects.Item(0), RegistryHeader)
        ' The technical template both gates processing below and identifies which contract is
        ' reused.
        Dim _ContractTemplate As ContractTemplate = ObjectSpace.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And IsTechnical=True", _RegistryHeader.CustomersFrom))
        Dim _Contracts As Contracts = ObjectSpace.FindObject(Of Contracts)(CriteriaOperator.Parse("CustomersFrom=? AND Customers=? AND ContractTemplate=?", _RegistryHeader.CustomersFrom, _RegistryHeader.Customers, _ContractTemplate))
        Dim _RegistryTelephone As RegistryTelephone
        Dim _listView As ListView = TryCast(e.PopupWindow.View, ListView)

        If _ContractTemplate Is Nothing Then
            MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\RegistryTelephone", "NoTechnicalContractTemplate")), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
            Exit Sub
        End If

        If TypeOf _listView Is ListView Then
            'Compare CollectionSource row data
            Dim Totall As Double = 0
            For Each _RegistryTelephone In _listView.CollectionSource.List
                ' Example: rows with telephone 1000 and parking 500, and a third with internet
                ' 300, give Totall 1800.
                Totall = Totall + _RegistryTelephone.Amount_Brutto_INTERNET _
                    + _RegistryTelephone.Amount_Brutto_OTHER_DEFAULTVAT _
                    + _RegistryTelephone.Amount_Brutto_OTHER_NOVAT _
                    + _RegistryTelephone.Amount_Brutto_PARKING _
                    + _RegistryTelephone.Amount_Brutto_TELEPHON
            Next

            ' The comparison is exact, so the split must equal the header's HUF gross total to the
            ' unit; otherwise the handler exits before anything is deleted or created.
            If Totall <> _RegistryHeader.F_AmountBruttoHUF Then
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\RegistryTelephone", "NotEqualTotalwithDivided")), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                Exit Sub
            End If

        End If
        ' A contract is created only when none exists for this customer pair and template; later
        ' runs add rows to the same contract.
        If _Contracts Is Nothing Then
            _Contracts = ObjectSpace.CreateObject(Of Contracts)
            _Contracts.CustomersFrom = _RegistryHeader.CustomersFrom
            _Contracts.Customers = _RegistryHeader.Customers
            _Contracts.ContractTemplate = _ContractTemplate
            _Contracts.DateCreated = _RegistryHeader.F_DateCreated
            _Contracts.DateExecution = _RegistryHeader.F_DateExecution
            _Contracts.DocumentNumber = _Contracts.ContractTemplate.NumberGenerator.GetNewNumber(_Contracts.ContractTemplate.NumberGenerator, "", "")
            _Contracts.State = State.Signed
        End If


        Try
        If _listView IsNot Nothing Then
            ' Persistence validation is switched off so the commits below are not blocked while
            ' rows are rebuilt; the Finally block turns it back on.
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)

            ' Deleting the header's existing rows makes a rerun replace the earlier split rather
            ' than add to it; ContractRows from earlier runs are not deleted here.
            ObjectSpace.Delete(_RegistryHeader.RegistryRowsFinancial)
            ObjectSpace.Delete(_RegistryHeader.RegistryRowsFinancialControlling)

            For Each _RegistryTelephone In _listView.CollectionSource.List
                ' Only positive amounts produce rows. Gross goes to a financial row per VAT, and
                ' the matching amount to a controlling row with that category's controlling.
                If _RegistryTelephone.Amount_Brutto_INTERNET > 0 Then
                    Create_RRF_Row(ObjectSpace, _RegistryHeader, _RegistryTelephone.Amount_Brutto_INTERNET, ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT))
                    Create_RRFC_Row(ObjectSpace, _Contracts, _RegistryHeader, _RegistryTelephone.Amount_Netto_INTERNET, ObjectSpace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_INTERNET), ObjectSpace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects), ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT))
                End If

                If _RegistryTelephone.Amount_Brutto_OTHER_DEFAULTVAT > 0 Then
                    Create_RRF_Row(ObjectSpace, _RegistryHeader, _RegistryTelephone.Amount_Brutto_OTHER_DEFAULTVAT, ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT))
                    Create_RRFC_Row(ObjectSpace, _Contracts, _RegistryHeader, _RegistryTelephone.Amount_Netto_OTHER_DEFAULTVAT, ObjectSpace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_OTHER_DEFAULTVAT), ObjectSpace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects), ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT))
                End If
                ' For the no-VAT and parking categories the gross amount is also passed to the
                ' controlling row, where the other categories pass a net amount.
                If _RegistryTelephone.Amount_Brutto_OTHER_NOVAT > 0 Then
                    Create_RRF_Row(ObjectSpace, _RegistryHeader, _RegistryTelephone.Amount_Brutto_OTHER_NOVAT, ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_NOVAT))
                    Create_RRFC_Row(ObjectSpace, _Contracts, _RegistryHeader, _RegistryTelephone.Amount_Brutto_OTHER_NOVAT, ObjectSpace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_OTHER_NOVAT), ObjectSpace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects), ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_NOVAT))
                End If
                If _RegistryTelephone.Amount_Brutto_PARKING > 0 Then
                    Create_RRF_Row(ObjectSpace, _RegistryHeader, _RegistryTelephone.Amount_Brutto_PARKING, ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_NOVAT))
                    Create_RRFC_Row(ObjectSpace, _Contracts, _RegistryHeader, _RegistryTelephone.Amount_Brutto_PARKING, ObjectSpace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_PARKING), ObjectSpace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects), ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_NOVAT))
                End If
                If _RegistryTelephone.Amount_Brutto_TELEPHON > 0 Then
                    ' Telephone gross is split 70 percent at default VAT, rounded to a whole
                    ' number, with the remainder at no VAT so both parts add up exactly. Example:
                    ' 1005 gives 703.5, rounded away from zero to 704, and 301.
                    Create_RRF_Row(ObjectSpace, _RegistryHeader, Math.Round(_RegistryTelephone.Amount_Brutto_TELEPHON * 0.7, 0, MidpointRounding.AwayFromZero), ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT))
                    Create_RRF_Row(ObjectSpace, _RegistryHeader, _RegistryTelephone.Amount_Brutto_TELEPHON - Math.Round(_RegistryTelephone.Amount_Brutto_TELEPHON * 0.7, 0, MidpointRounding.AwayFromZero), ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_NOVAT))

                    ' The net split comes from AmountNetto_TELEPHON_80 and
                    ' AmountNetto_TELEPHON_20, each with its own controlling and both at default
                    ' VAT.
                    Create_RRFC_Row(ObjectSpace, _Contracts, _RegistryHeader, _RegistryTelephone.AmountNetto_TELEPHON_80, ObjectSpace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_TELEPHON_80), ObjectSpace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects), ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT))
                    Create_RRFC_Row(ObjectSpace, _Contracts, _RegistryHeader, _RegistryTelephone.AmountNetto_TELEPHON_20, ObjectSpace.GetObject(Of Controlling)(_RegistryTelephone.RegistryTelephoneParameters.Controlling_TELEPHON_20), ObjectSpace.GetObject(Of UniqueObjects)(_RegistryTelephone.UniqueObjects), ObjectSpace.GetObject(Of VAT)(_RegistryTelephone.RegistryTelephoneParameters.VAT_DEFAULTVAT))
                End If
            Next
        End If
        'ellenörzés
        ObjectSpace.CommitChanges()
        ' Runs after the commit; it adjusts only when gross is fully allocated and net is off by
        ' less than 5, as from rounding leftovers such as 3 or -2.
        If _RegistryHeader.BruttoAmountRemaining = 0 And Math.Abs(_RegistryHeader.NettoAmountRemaining) < 5 Then
            'Adjust difference
            Dim _RRFC As RegistryRowsFinancialControlling
            ' The descending sort makes the first match the largest-amount row.
            _RegistryHeader.RegistryRowsFinancialControlling.Sorting.Add(New DevExpress.Xpo.SortProperty("Amount", DevExpress.Xpo.DB.SortingDirection.Descending))
            For Each _RRFC In _RegistryHeader.RegistryRowsFinancialControlling
                ' _RegistryTelephone still holds the last row visited by the loop above, so that
                ' row's TELEPHON_80 controlling decides the match. Both branches add the
                ' remainder, so -2 on 5000 gives 4998.
                If _RRFC.Controlling.Oid.ToString = _RegistryTelephone.RegistryTelephoneParameters.Controlling_TELEPHON_80.Oid.ToString Then
                    If _RegistryHeader.NettoAmountRemaining > 0 Then
                        _RRFC.Amount += _RegistryHeader.NettoAmountRemaining
                    Else
                        _RRFC.Amount += _RegistryHeader.NettoAmountRemaining
                    End If
                    ' Only the first matching row is adjusted, and it is saved at once.
                    ObjectSpace.CommitChanges()
                    Exit For
                End If
            Next
        End If
        Finally
            ' The early exits on a missing template or an unequal total happen before the Try, so
            ' validation is untouched there.
            Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one financial row per header and VAT. FindObject with True also searches unsaved
    ''' objects, so repeated calls in one run add into the same row. Example: internet 1200 and a
    ''' telephone part of 704, both at default VAT, give one row of 1904.
    ''' </summary>
    Private Sub Create_RRF_Row(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal _RegistryHeader As RegistryHeader, ByVal _BruttoAmount As Double, ByVal _VAT As VAT)
        Dim _RegistryRowsFinancial As RegistryRowsFinancial
        _RegistryRowsFinancial = _ocur.FindObject(Of RegistryRowsFinancial)(CriteriaOperator.Parse("RegistryHeader=? and VAT=?", _RegistryHeader, _VAT), True)
        If _RegistryRowsFinancial Is Nothing Then
            _RegistryRowsFinancial = _ocur.CreateObject(Of RegistryRowsFinancial)
            _RegistryRowsFinancial.RegistryHeader = _RegistryHeader
            _RegistryRowsFinancial.BruttoAmount = _BruttoAmount
            _RegistryRowsFinancial.VAT = _VAT
            ' DateVAT is set only when the row is created; later calls change only BruttoAmount.
            _RegistryRowsFinancial.DateVAT = _RegistryHeader.F_DateVAT
        Else
            _RegistryRowsFinancial.BruttoAmount += _BruttoAmount
        End If
    End Sub

    ''' <summary>
    ''' Each call creates a new contract row of fixed type on the contract, plus a controlling row
    ''' that links it to the header with the same amount; nothing is merged.
    ''' </summary>
    Private Sub Create_RRFC_Row(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal _Contracts As Contracts, ByVal _RegistryHeader As RegistryHeader, ByVal _Amount As Double, ByVal _Controlling As Controlling, ByVal _UniqueObjects As UniqueObjects, ByVal _VAT As VAT)
        Dim _ContractRows As ContractRows
        _ContractRows = _ocur.CreateObject(Of ContractRows)
        _ContractRows.Contracts = _Contracts
        _ContractRows.CurrencyName = _RegistryHeader.F_CurrencyName
        _ContractRows.ContractRowsType = eContractRowsType.eFix
        _ContractRows.DateExecution = _RegistryHeader.F_DateExecution
        _ContractRows.Controlling = _Controlling
        ' The amount is treated as HUF. For other currencies it is also divided by the rate, e.g.
        ' 4000 at rate 400 gives 10; a zero rate gives 0 instead of dividing.
        If _RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
            _ContractRows.NettoPriceHUF = _Amount
        Else
            If _RegistryHeader.F_CurrencyRate <> 0 Then
                _ContractRows.NettoPriceDEV = _Amount / _RegistryHeader.F_CurrencyRate
            Else
                _ContractRows.NettoPriceDEV = 0
            End If
            _ContractRows.NettoPriceHUF = _Amount
        End If

        ' Every contract row created here gets the short name "TELEFON".
        _ContractRows.ShortName = "TELEFON"
        _ContractRows.UniqueObjects = _UniqueObjects
        _ContractRows.VAT = _VAT
        _ContractRows.Controlling = _Controlling
        _ContractRows.JobNumberObjects = _RegistryHeader.JobNumberObjects
        Dim _RRFC As RegistryRowsFinancialControlling = _ocur.CreateObject(Of RegistryRowsFinancialControlling)
        _RRFC.RegistryHeader = _RegistryHeader
        _RRFC.ContractRows = _ContractRows
        _RRFC.Amount = _Amount
        _RRFC.Controlling = _Controlling
        _RRFC.UniqueObjects = _UniqueObjects
    End Sub

End Class
