' Serves the order-in row views. Two popup actions move the selected rows, either OrderInRows or
' OrderInRowsOther, to another editable, non-storno order header of the same customer. A third
' action edits a row's quantity through a popup object. Each popup action builds its view in
' CustomizePopupWindowParams from a fresh object space, and its Execute handler applies the choice
' in the current view's object space and commits. OnActivated and OnDeactivated attach and detach
' handlers by view id: one validates the quantity popup on accept, and one fills an
' advance-balance list on refresh, reporting progress through the InitWork, DoWork and FinalWork
' events.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering

Public Class OrderInRowsVC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        ' Registers the actions set up in InitializeComponent, so it must run after that call has
        ' filled the components container.
        Me.RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Only the refresh handler raises these. InitWork gives the range as minimum 1, step 1 and
    ''' maximum equal to the number of customer groups, DoWork fires once per group, and FinalWork
    ''' fires once at the end.
    ''' </summary>
    Public Event InitWork(_Minimum As Long, _Step As Long, _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Handlers are chosen by view id, so this one controller serves both the quantity popup
        ' and the advance-balance list. OnDeactivated must remove exactly the same handlers.
        If View.Id = "ORI_ChangeQTT_PopUp_DetailView" Then
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf ORI_ChangeQTT_PopUp_DetailView_AcceptAction_Executing
        End If
        If View.Id = "OrderInRowsAdvanceBallanceInfo_ListView" Then
            AddHandler Frame.GetController(Of RefreshController).RefreshAction.Executed, AddressOf OrderInRowsAdvanceBallanceInfo_ListView_RefreshAction_Executed
            ' Refresh runs right after the Executed handler is attached, so the list is filled on
            ' activation. Running it before AddHandler would leave the list empty.
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Mirrors OnActivated, so no handler stays attached to the frame's controllers after the
        ' view changes.
        If View.Id = "ORI_ChangeQTT_PopUp_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf ORI_ChangeQTT_PopUp_DetailView_AcceptAction_Executing
        End If
        If View.Id = "OrderInRowsAdvanceBallanceInfo_ListView" Then
            RemoveHandler Frame.GetController(Of RefreshController).RefreshAction.Executed, AddressOf OrderInRowsAdvanceBallanceInfo_ListView_RefreshAction_Executed
        End If
    End Sub

    Private Sub aMoveOrderInRowsToOtherOrderInHeader_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aMoveOrderInRowsToOtherOrderInHeader.CustomizePopupWindowParams
        Try
            ' The popup list uses its own object space, separate from the view's. Execute later
            ' maps the chosen header back into the view's space.
            Dim _os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _OrderInRows As OrderInRows = TryCast(View.SelectedObjects(0), OrderInRows)
            Dim _cs As New CollectionSource(_os, GetType(OrderInHeader))
            With _cs
                .BeginUpdateCriteria()
                ' Only the first selected row decides the customer. That customer is loaded into
                ' the new object space so the criteria parameter belongs to the same space as the
                ' listed headers.
                .Criteria.Add("Criteria", CriteriaOperator.Parse("Customers=? AND IsEditable=True AND IsStorno=False", _os.GetObject(Of Customers)(_OrderInRows.OrderInHeader.Customers)))
                .EndUpdateCriteria()
            End With
            e.View = Application.CreateListView("OrderInHeader_ListView_Select", _cs, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    Private Sub aMoveOrderInRowsToOtherOrderInHeader_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aMoveOrderInRowsToOtherOrderInHeader.Execute
        Try
            Dim _os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' GetObject brings the header chosen in the popup's object space into this view's
            ' object space, so it can be assigned to the rows here.
            Dim _NewOrderinHeader As OrderInHeader = _os.GetObject(Of OrderInHeader)(TryCast(e.PopupWindow.View.SelectedObjects(0), OrderInHeader))
            ' Throwing jumps to the catch below, so nothing is changed or committed.
            If _NewOrderinHeader Is Nothing Then
                Throw New Exception("*Nem lett kiválasztva az új bejövő megrendelés!")
            End If
            For Each o In View.SelectedObjects
                Dim _OrderInRows As OrderInRows = o
                _OrderInRows.OrderInHeader = _NewOrderinHeader
                ' Places each moved row at the end: its index is the target header's row count at
                ' the moment of assignment, so a target holding 3 rows gives index 3.
                _OrderInRows.RowIndex = _NewOrderinHeader.OrderInRows.Count
            Next
            ' A single commit covers all moved rows. If an exception occurs earlier in the loop,
            ' this handler saves nothing.
            _os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the OrderInRows move above, but for OrderInRowsOther rows.
    ''' </summary>
    Private Sub aMoveOrderInRowsOtherToOtherOrderInHeader_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aMoveOrderInRowsOtherToOtherOrderInHeader.CustomizePopupWindowParams
        Try
            Dim _os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _OrderInRows As OrderInRowsOther = TryCast(View.SelectedObjects(0), OrderInRowsOther)
            Dim _cs As New CollectionSource(_os, GetType(OrderInHeader))
            With _cs
                .BeginUpdateCriteria()
                .Criteria.Add("Criteria", CriteriaOperator.Parse("Customers=? AND IsEditable=True AND IsStorno=False", _os.GetObject(Of Customers)(_OrderInRows.OrderInHeader.Customers)))
                .EndUpdateCriteria()
            End With
            e.View = Application.CreateListView("OrderInHeader_ListView_Select", _cs, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    Private Sub aMoveOrderInRowsOtherToOtherOrderInHeader_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aMoveOrderInRowsOtherToOtherOrderInHeader.Execute
        Try
            Dim _os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _NewOrderinHeader As OrderInHeader = _os.GetObject(Of OrderInHeader)(TryCast(e.PopupWindow.View.SelectedObjects(0), OrderInHeader))
            If _NewOrderinHeader Is Nothing Then
                Throw New Exception("*Nem lett kiválasztva az új bejövő megrendelés!")
            End If
            For Each o In View.SelectedObjects
                Dim _OrderInRowsOther As OrderInRowsOther = o
                _OrderInRowsOther.OrderInHeader = _NewOrderinHeader
                ' The index counts the target's OrderInRowsOther collection, not its OrderInRows.
                _OrderInRowsOther.RowIndex = _NewOrderinHeader.OrderInRowsOther.Count
            Next
            _os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    Private Sub aORI_ChangeQTT_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aORI_ChangeQTT.CustomizePopupWindowParams
        Dim _os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _oi As OrderInRows = TryCast(View.SelectedObjects(0), OrderInRows)
        ' The popup object lives in the new object space's session and is prefilled with the row's
        ' three quantities. Its OrderInRows reference is the same row loaded into that space.
        Dim _BF As New ORI_ChangeQTT_PopUp(_os.Session)
        With _BF
            .QTT = _oi.QTT
            .QTT_Storaged = _oi.QTT_Storaged
            .QTT_Storaged_Will = _oi.QTT_Storaged_Will
            .OrderInRows = _os.GetObject(Of OrderInRows)(_oi)
        End With
        ' This view id matches the check in OnActivated, which attaches the accept validation.
        e.View = Application.CreateDetailView(_os, "ORI_ChangeQTT_PopUp_DetailView", True, _BF)
    End Sub

    Private Sub aORI_ChangeQTT_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aORI_ChangeQTT.Execute
        Dim _os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _BF As ORI_ChangeQTT_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_ChangeQTT_PopUp)
        Dim _oi As OrderInRows = TryCast(View.SelectedObjects(0), OrderInRows)
        ' Only QTT is written back, to the row in the view's object space. The stored quantities
        ' shown in the popup are not copied.
        _oi.QTT = _BF.QTT
        _os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Runs before the dialog accepts. For example, QTT 5 with QTT_Storaged 8 is rejected and the
    ''' popup stays open.
    ''' </summary>
    Private Sub ORI_ChangeQTT_PopUp_DetailView_AcceptAction_Executing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Try
            Dim _ORI_ChangeQTT_PopUp As ORI_ChangeQTT_PopUp = TryCast(View.SelectedObjects(0), ORI_ChangeQTT_PopUp)
            If Not _ORI_ChangeQTT_PopUp Is Nothing Then
                If _ORI_ChangeQTT_PopUp.QTT < _ORI_ChangeQTT_PopUp.QTT_Storaged Then
                    ' Cancel is set before throwing, so the accept stays cancelled while the catch
                    ' shows the message.
                    e.Cancel = True
                    Throw New Exception("*A rendelt mennyiség kisebb, mint a már kitárolt mennyiség!")
                End If
            End If
        Catch ex As Exception
            ' The caption is a localized text looked up through CaptionHelper.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub OrderInRowsAdvanceBallanceInfo_ListView_RefreshAction_Executed(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.ActionBaseEventArgs)
        Dim _os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _OrderInRowsAdvanceBallanceInfo As OrderInRowsAdvanceBallanceInfo
        Dim _IR As New XPQuery(Of InvoiceRows)(_os.Session)
        ' Takes invoice rows of numbered, non-editable invoices whose upper-cased short name
        ' contains the literal, groups them by the invoice's customer and sums their gross HUF
        ' amounts. The literal must be upper case for the match to work.
        Dim q = From _InvoiceRows In _IR Where String.IsNullOrEmpty(_InvoiceRows.InvoiceHeader.DocumentNumber) = False AndAlso _InvoiceRows.InvoiceHeader.IsEditable = False AndAlso _InvoiceRows.ShortName.ToUpper.Contains("ELŐLEG") AndAlso _InvoiceRows.InvoiceHeader IsNot Nothing Group _InvoiceRows By _InvoiceRows.InvoiceHeader.Customers Into g = Group Select Customers, BallanceHUF_Advance = g.Sum(Function(inv) inv.SumPriceBruttoHUF)
        ' Count executes the query once to size the progress, and the loop below enumerates it
        ' again.
        RaiseEvent InitWork(1, 1, q.Count)
        For Each p In q
            RaiseEvent DoWork()
            ' Lists only customers whose rounded balance exceeds 100 in absolute value. For
            ' example, 100.4 rounds to 100 and is skipped, while 100.5 rounds to 101 and is shown.
            If Math.Abs(Math.Round(p.BallanceHUF_Advance, 0, MidpointRounding.AwayFromZero)) > 100 Then
                ' A summary entry carrying the customer's balance is added straight to the list's
                ' collection source.
                _OrderInRowsAdvanceBallanceInfo = _os.CreateObject(Of OrderInRowsAdvanceBallanceInfo)()
                _OrderInRowsAdvanceBallanceInfo.Customers = p.Customers
                _OrderInRowsAdvanceBallanceInfo.BallanceHUF_Advance = p.BallanceHUF_Advance
                CType(View, ListView).CollectionSource.Add(_OrderInRowsAdvanceBallanceInfo)
                ' Then one entry is added for each non-deleted row of the customer's non-deleted,
                ' editable order headers. These entries get a zero balance, so only the summary
                ' line carries the amount.
                Dim _oirs As New XPCollection(Of OrderInRows)(_os.Session, CriteriaOperator.Parse("IsNull(OrderInHeader.GCRecord)=True and IsNull(GCRecord)=True and OrderInHeader.Customers=? and OrderInHeader.IsEditable=True and IsNull(OrderInHeader)=False", p.Customers))
                For Each _oir In _oirs
                    _OrderInRowsAdvanceBallanceInfo = _os.CreateObject(Of OrderInRowsAdvanceBallanceInfo)()
                    _OrderInRowsAdvanceBallanceInfo.Customers = p.Customers
                    _OrderInRowsAdvanceBallanceInfo.BallanceHUF_Advance = 0
                    _OrderInRowsAdvanceBallanceInfo.OrderInRows = _oir
                    CType(View, ListView).CollectionSource.Add(_OrderInRowsAdvanceBallanceInfo)
                Next
            End If
        Next
        ' Signals that progress has ended, including when no group passed the threshold.
        RaiseEvent FinalWork()
    End Sub

End Class
