' Keeps users' pivot lists down to their own records, rewrites invoice row balance columns with
' raw SQL, and links selected users to a pivot. OnActivated looks up the current user and uses it
' to filter two specific list views by pivot membership or by creator. The recalculation action
' first runs bulk SQL updates in the dialect chosen by GLOBAL_SQLType. It then writes one balance
' update per row of the selected pivot and reports its progress through the declared events. The
' user selection action fills a popup with users and commits one link object per chosen user in
' its own UnitOfWork.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

Public Class InvoiceRowsPivotVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Progress notifications for listeners. The recalculation action raises InitWork once with
    ''' minimum 1, step 1 and the row count as maximum, then DoWork once per row and FinalWork after
    ''' the loop.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event InitWork2(ByVal _Minimum2 As Long, ByVal _Step2 As Long, ByVal _Maximum2 As Long)
    Public Event DoWork()
    Public Event DoWork2()
    Public Event FinalWork()
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        Dim currentObjecSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentUser As User
        ' The user is reloaded by key inside this view's object space, so that the comparisons and
        ' criteria below use an object from the same session.
        If Not currentObjecSpace Is Nothing Then currentUser = currentObjecSpace.GetObjectByKey(Of User)(currentObjecSpace.GetKeyValue(SecuritySystem.CurrentUser))
        If View.Id = "InvoiceRowsPivot_ListView_UserEnable" Then
            Dim currentListView As DevExpress.ExpressApp.ListView
            currentListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If Not currentListView Is Nothing Then

                Dim currentCriteria As String
                currentCriteria = ""
                ' Builds a literal "Oid in (...)" list of the pivots whose user links include the
                ' current user. For example, matches with Oids A and B give "Oid in ('A', 'B')".
                For Each _invoiceRowsPivot As InvoiceRowsPivot In currentListView.CollectionSource.List
                    For Each _iInvoiceRowsPivotUser As InvoiceRowsPivotUser In _invoiceRowsPivot.InvoiceRowsPivotUser
                        If _iInvoiceRowsPivotUser.User.Oid.ToString = currentUser.Oid.ToString Then
                            If currentCriteria = "" Then
                                currentCriteria = "Oid in ('" & _invoiceRowsPivot.Oid.ToString & "'"
                            Else
                                currentCriteria = currentCriteria & ", '" & _invoiceRowsPivot.Oid.ToString & "'"
                            End If
                            ' Stops scanning a pivot's links after the first match, so each pivot
                            ' is added once even if the same user is linked to it more than once.
                            Exit For
                        End If
                    Next
                Next
                If currentCriteria = "" Then
                    ' With no matching pivot, the always-false criterion makes the list empty
                    ' instead of leaving it unfiltered.
                    currentCriteria = "1=2"
                Else
                    currentCriteria = currentCriteria & ")"
                End If
                ' Wrapping the change in Begin/EndUpdateCriteria applies it as one update, and the
                ' "ByEnabled" key replaces any earlier criterion stored under that name.
                currentListView.CollectionSource.BeginUpdateCriteria()
                currentListView.CollectionSource.Criteria("ByEnabled") = CriteriaOperator.Parse(currentCriteria)
                currentListView.CollectionSource.EndUpdateCriteria()
            End If
        End If
        If View.Id = "InvoiceRowsPivot_ListView_UserCreated" Then
            Dim currentListView As DevExpress.ExpressApp.ListView
            currentListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If Not currentListView Is Nothing Then
                currentListView.CollectionSource.BeginUpdateCriteria()
                ' The user is passed as a query parameter, so only rows whose UserCreated equals
                ' the current user remain under the "ByUser" key.
                currentListView.CollectionSource.Criteria("ByUser") = CriteriaOperator.Parse("UserCreated=? ", currentUser)
                currentListView.CollectionSource.EndUpdateCriteria()
            End If
        End If
    End Sub

    Private Sub aRecalculateBallanceInvoiceRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRecalculateBallanceInvoiceRows.Execute
        Dim currentObjecSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Raw SQL goes through a separate UnitOfWork on the same data layer, outside the view's
        ' object space. View.Refresh at the end reloads the changed values.
        Dim uo As New UnitOfWork(currentObjecSpace.Session.DataLayer)
        ' Works on the first selected pivot, so the action needs at least one selected object.
        Dim currentObject As InvoiceRowsPivot = TryCast(View.SelectedObjects(0), InvoiceRowsPivot)

        Dim _ballanceHUF As Double = 0
        Dim _ballanceDEV As Double = 0
        Dim _ratio As Double = 0

        Dim _Value As String = ""
        _Value = "UPDATE InvoiceRows SET SumGrossMarginHUF=SumPriceHUF,SumGrossMarginDEV=SumPriceDEV  WHERE OrderInRowsOther Is Not NULL"
        ' Each dialect runs the same two steps in order. First, rows with OrderInRowsOther set get
        ' gross margin equal to price. Then the DEV average price and gross margin are recomputed
        ' from the HUF columns divided by the header's CurrencyRate. The CurrencyRate > 0
        ' condition skips headers that would cause a division by zero.
        Select Case GLOBAL_SQLType
            Case eSQLType.MSSQL
                _Value = "UPDATE InvoiceRows SET SumGrossMarginHUF=SumPriceHUF,SumGrossMarginDEV=SumPriceDEV  WHERE OrderInRowsOther Is Not NULL"
                uo.ExecuteNonQuery(_Value)
                _Value = " UPDATE t1 "
                _Value += " SET t1.SumAveragePriceDEV=t1.SumAveragePriceHUF/t2.CurrencyRate,"
                _Value += " t1.SumGrossMarginDEV = t1.SumGrossMarginHUF / t2.CurrencyRate"
                _Value += " FROM InvoiceRows t1 JOIN InvoiceHeader t2 ON  t1.InvoiceHeader = t2.Oid "
                _Value += " WHERE t2.CurrencyRate > 0"

                uo.ExecuteNonQuery(_Value)
            Case eSQLType.MySQL
                _Value = "UPDATE InvoiceRows SET SumGrossMarginHUF=SumPriceHUF,SumGrossMarginDEV=SumPriceDEV  WHERE OrderInRowsOther Is Not NULL"
                uo.ExecuteNonQuery(_Value)
                _Value = " UPDATE InvoiceRows t1 JOIN InvoiceHeader t2 ON  t1.InvoiceHeader = t2.Oid "
                _Value += " SET t1.SumAveragePriceDEV=t1.SumAveragePriceHUF/t2.CurrencyRate,"
                _Value += " t1.SumGrossMarginDEV = t1.SumGrossMarginHUF / t2.CurrencyRate"
                _Value += " WHERE t2.CurrencyRate > 0"

                uo.ExecuteNonQuery(_Value)
            Case eSQLType.PostgreSQL
                ' PostgreSQL needs quoted identifiers to keep the mixed-case table and column
                ' names, and it uses UPDATE ... FROM instead of a JOIN.
                _Value = "UPDATE ""InvoiceRows"" SET ""SumGrossMarginHUF""=""SumPriceHUF"",""SumGrossMarginDEV""=""SumPriceDEV""  WHERE ""OrderInRowsOther"" Is Not NULL"
                uo.ExecuteNonQuery(_Value)
                _Value = " UPDATE ""InvoiceRows"" t1 "
                _Value += " SET ""SumAveragePriceDEV""=""t1"".""SumAveragePriceHUF""/""t2"".""CurrencyRate"","
                _Value += " ""SumGrossMarginDEV"" = ""t1"".""SumGrossMarginHUF"" / ""t2"".""CurrencyRate"" FROM ""InvoiceHeader"" t2 "
                _Value += " WHERE ""t1"".""InvoiceHeader"" = ""t2"".""Oid"" AND ""t2"".""CurrencyRate"" > 0"

                uo.ExecuteNonQuery(_Value)
        End Select


        RaiseEvent InitWork(1, 1, currentObject.InvoiceRows_Table.Count)
        Dim _partner As PCIGroup
        For Each _invoiceRows As InvoiceRows In currentObject.InvoiceRows_Table
            RaiseEvent DoWork()
            _ballanceHUF = 0
            _ballanceDEV = 0
            _ratio = 0

            ' The partner is the PCIGroup with PartnerType 0 whose CustomersFrom, Customers and
            ' ConnectInfo match the row's invoice header. Rows without such a partner are skipped
            ' and their stored balances stay as they were.
            _partner = currentObjecSpace.FindObject(Of PCIGroup)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=0 and ConnectInfo=?", _
                                                                                        _invoiceRows.InvoiceHeader.CustomersFrom, _
                                                                                        _invoiceRows.InvoiceHeader.Customers, _
                                                                                        _invoiceRows.InvoiceHeader.ConnectInfo))

            ' The ratio is outstanding balance over account amount, taken in HUF when the account
            ' currency is HUF and in the foreign currency otherwise. A zero amount leaves the
            ' ratio at 0, which writes zero balances.
            If Not _partner Is Nothing Then
                If _partner.CurrencyName_Account.ShortName = "HUF" Then
                    If _partner.AmountHUF_Account <> 0 Then
                        _ratio = _partner.BallanceHUF / _partner.AmountHUF_Account
                    End If
                Else
                    If _partner.AmountDEV_Account <> 0 Then
                        _ratio = _partner.BallanceDEV / _partner.AmountDEV_Account
                    End If
                End If
                ' HUF is rounded to whole units and DEV to two decimals, with halves rounded away
                ' from zero. Example: balance 250 over amount 1000 gives ratio 0.25, and a
                ' SumPriceHUF of 1234 gives 308.5, which becomes 309.
                _ballanceHUF = Math.Round(_ratio * _invoiceRows.SumPriceHUF, 0, MidpointRounding.AwayFromZero)
                _ballanceDEV = Math.Round(_ratio * _invoiceRows.SumPriceDEV, 2, MidpointRounding.AwayFromZero)
                _Value = ""
                Select Case GLOBAL_SQLType
                    Case eSQLType.MSSQL
                        ' Formatting with en-US guarantees a dot as the decimal separator in the
                        ' SQL literal, whatever the machine's culture.
                        _Value = "update InvoiceRows set SumBallanceHUF=" & _ballanceHUF.ToString(New Globalization.CultureInfo("en-US")) & ",SumBallanceDEV=" & _ballanceDEV.ToString(New Globalization.CultureInfo("en-US"))
                        _Value += " Where Oid='" & _invoiceRows.Oid.ToString & "'"
                    Case eSQLType.MySQL
                        _Value = "update InvoiceRows set SumBallanceHUF=" & _ballanceHUF.ToString(New Globalization.CultureInfo("en-US")) & ",SumBallanceDEV=" & _ballanceDEV.ToString(New Globalization.CultureInfo("en-US"))
                        _Value += " Where Oid='" & _invoiceRows.Oid.ToString & "'"
                    Case eSQLType.PostgreSQL
                        _Value = "update ""InvoiceRows"" set ""SumBallanceHUF""=" & _ballanceHUF.ToString(New Globalization.CultureInfo("en-US")) & ",""SumBallanceDEV""=" & _ballanceDEV.ToString(New Globalization.CultureInfo("en-US"))
                        _Value += " Where ""Oid""='" & _invoiceRows.Oid.ToString & "'"
                End Select

                ' One UPDATE per row, each executed right away against the database.
                uo.ExecuteNonQuery(_Value)

            End If
        Next
        RaiseEvent FinalWork()
        View.Refresh()
    End Sub

    Private Sub aSelectUsers_InvoiceRowsPivot_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSelectUsers_InvoiceRowsPivot.CustomizePopupWindowParams
        ' The popup gets its own object space, so the users listed there belong to a different
        ' session than this view's objects.
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim users As New CollectionSource(os, GetType(User))
        ' Passing False creates the popup list as a non-root view over the supplied user
        ' collection.
        e.View = Application.CreateListView("User_ListView_Find", users, False)
    End Sub

    Private Sub aSelectUsers_InvoiceRowsPivot_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSelectUsers_InvoiceRowsPivot.Execute
        ' The pivot is the master object of this nested list's property collection source, which
        ' is why the action works only inside a pivot's detail view.
        Dim currentInvoiceRowsPivot As InvoiceRowsPivot = DirectCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, InvoiceRowsPivot)
        Dim currentXPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myUnitOfWork As New UnitOfWork(currentXPObjectSpace.Session.DataLayer)
        Dim currentInvoiceRowsPivotUser As InvoiceRowsPivotUser
        If currentInvoiceRowsPivot Is Nothing Then Exit Sub
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            For Each currentUser As User In e.PopupWindow.View.SelectedObjects
                currentInvoiceRowsPivotUser = New InvoiceRowsPivotUser(myUnitOfWork)
                ' The pivot and each user are reloaded by key into myUnitOfWork, because objects
                ' from other sessions cannot be assigned to a new object in this unit of work.
                currentInvoiceRowsPivotUser.InvoiceRowsPivot = myUnitOfWork.GetObjectByKey(Of InvoiceRowsPivot)(currentInvoiceRowsPivot.Oid)
                currentInvoiceRowsPivotUser.User = myUnitOfWork.GetObjectByKey(Of User)(currentUser.Oid)
            Next
            ' All new links are committed together, once per popup confirmation. Choosing a user
            ' who is already linked adds another link record.
            myUnitOfWork.CommitChanges()
        End If
        Dim _nestedFrame As DevExpress.ExpressApp.NestedFrame = TryCast(Frame, DevExpress.ExpressApp.NestedFrame)
        If Not _nestedFrame Is Nothing Then
            Dim currentView As DevExpress.ExpressApp.View
            currentView = _nestedFrame.View
            ' Refreshing the nested frame's object space reloads the committed links into the
            ' list.
            currentView.ObjectSpace.Refresh()
        End If
    End Sub

End Class
