Imports DevExpress.ExpressApp

''' <summary>
''' Base of the cashflow report controllers of the Windows and web modules. Its Generate cashflow
''' report action fills a header's rows from the bank and cash documents, raising the progress
''' events (InitWork, DoWork, FinalWork) that the Windows controller binds to its wait form.
''' </summary>
Partial Public Class GLReportCashflowVC
    Inherits ViewController

    Public Sub New()
        MyBase.New()
        Me.components = New System.ComponentModel.Container()
        Me.aGenerateCashflowReport = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateCashflowReport.Caption = "Generate cashflow report"
        Me.aGenerateCashflowReport.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGenerateCashflowReport.Id = "aGenerateCashflowReport"
        Me.aGenerateCashflowReport.ImageName = "stopwatch_run"
        RegisterActions(components)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents aGenerateCashflowReport As DevExpress.ExpressApp.Actions.SimpleAction

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    ''' <summary>Generate is shown on the header's form and on its rows' lists only.</summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        aGenerateCashflowReport.Active.SetItemValue("", View.Id = "GLReportCashflowHeader_DetailView" OrElse View.Id Like "GLReportCashflowHeader_GLReportCashflowRows_ListView*")
    End Sub

    ''' <summary>
    ''' Replaces the header's rows as GLRowsVC's Generate GL report does: a row per row of the
    ''' finalized bank and cash documents of the period, and per liquid asset one opening row
    ''' (dated the first day) adding up its rows before the period.
    ''' </summary>
    Private Sub aGenerateCashflowReport_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateCashflowReport.Execute
        Dim _ObjSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _Uow As New DevExpress.Xpo.UnitOfWork(_ObjSpace.Session.DataLayer)
        Dim _Header As GLReportCashflowHeader = Nothing
        ' The header is the master of a nested rows list, the header of a root list's first row or
        ' the form's object, reloaded into _Uow, which its new rows are made in.
        If TypeOf View Is ListView Then
            Dim lv As ListView = CType(View, ListView)
            If TypeOf lv.CollectionSource Is PropertyCollectionSource Then
                _Header = _Uow.GetObjectByKey(Of GLReportCashflowHeader)(CType(CType(lv.CollectionSource, PropertyCollectionSource).MasterObject, GLReportCashflowHeader).Oid)
            ElseIf lv.CollectionSource.List.Count > 0 Then
                _Header = _Uow.GetObjectByKey(Of GLReportCashflowHeader)(CType(lv.CollectionSource.List(0), GLReportCashflowRows).GLReportCashflowHeader.Oid)
            End If
        Else
            _Header = _Uow.GetObjectByKey(Of GLReportCashflowHeader)(CType(View.CurrentObject, GLReportCashflowHeader).Oid)
        End If
        If _Header Is Nothing Then Exit Sub

        GeneralFunction.GLOBAL_HAS_Audit = False
        Dim _Query As New QueryStatistics(_Uow) With {.ObjectKey = _Header.Oid, .ObjectName = "GLReportCashflowHeader", .TimeStart = GeneralFunction.GetSQLTime(_Uow)}
        _Uow.Delete(_Header.GLReportCashflowRows)

        ' The liquid assets' rows of finalized bank and cash documents up to the end of ToDate, of the
        ' header's company, or of every company with IsCustomersFrom.
        Dim _criteria As DevExpress.Data.Filtering.CriteriaOperator = DevExpress.Data.Filtering.CriteriaOperator.Parse("GLHeader.IsEditable=False and GLHeader.GLDocumentType in (?,?) and isnull(LiquidAssets)=False and GLHeader.DateExecution<?", eGLDocumentType.eGLBank, eGLDocumentType.eGLCassa, DateAdd(DateInterval.Minute, 1440, _Header.ToDate.Date))
        If Not _Header.IsCustomersFrom Then _criteria = DevExpress.Data.Filtering.CriteriaOperator.And(_criteria, DevExpress.Data.Filtering.CriteriaOperator.Parse("GLHeader.CustomersFrom=?", _Header.CustomersFrom))
        Dim _GLRows As New DevExpress.Xpo.XPCollection(Of GLRows)(_Uow, _criteria)
        Dim _OpenRows As New Dictionary(Of LiquidAssets, GLReportCashflowRows)

        RaiseEvent InitWork(1, 1, _GLRows.Count)
        _Query.RecordNumber = _GLRows.Count
        For Each Item As GLRows In _GLRows
            RaiseEvent DoWork()
            Dim _Open As Boolean = Item.GLHeader.DateExecution < _Header.FromDate.Date
            Dim _Row As GLReportCashflowRows = Nothing
            If Not (_Open AndAlso _OpenRows.TryGetValue(Item.LiquidAssets, _Row)) Then
                _Row = New GLReportCashflowRows(_Uow)
                _Row.GLReportCashflowHeader = _Header
                _Row.GLReportRowsState = eGLReportRowsState.eGLFinal
                _Row.LiquidAssets = Item.LiquidAssets
                _Row.CustomersFrom = Item.GLHeader.CustomersFrom
                _Row.DateExecution = If(_Open, _Header.FromDate.Date, Item.GLHeader.DateExecution.Date)
                _Row.DateExecution_Y = GeneralFunction.AlignStr(DatePart(DateInterval.Year, _Row.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 4)
                _Row.DateExecution_Q = GeneralFunction.AlignStr(DatePart(DateInterval.Quarter, _Row.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                _Row.DateExecution_M = GeneralFunction.AlignStr(DatePart(DateInterval.Month, _Row.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                _Row.DateExecution_W = GeneralFunction.AlignStr(DatePart(DateInterval.WeekOfYear, _Row.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                If _Open Then _OpenRows.Add(Item.LiquidAssets, _Row)
            End If
            If _Open Then
                _Row.AmountHUF_Open += Item.InAmountHUF - Item.OutAmountHUF
                _Row.AmountDEV_Open += Item.InAmountDEV - Item.OutAmountDEV
            Else
                _Row.InAmountHUF = Item.InAmountHUF
                _Row.OutAmountHUF = Item.OutAmountHUF
                _Row.InAmountDEV = Item.InAmountDEV
                _Row.OutAmountDEV = Item.OutAmountDEV
                ' The other side of the liquid asset's account: an inflow's credit account, an
                ' outflow's debit account (as GLBankVC reads a row back).
                _Row.ChartOfAccounts = If(Item.InAmountHUF > 0, Item.CreditChartOfAccounts, Item.DebitChartOfAccounts)
                _Row.Customers = Item.Customer
                _Row.ConnectInfo = Item.ConnectInfo
                _Row.Controlling = Item.Controlling
                _Row.CostHolder = Item.CostHolder
                _Row.CostPlace = Item.CostPlace
                _Row.JobNumberObjects = Item.JobNumberObjects
                _Row.UniqueObjects = Item.UniqueObjects
            End If
        Next
        RaiseEvent FinalWork()

        _Query.TimeStop = GeneralFunction.GetSQLTime(_Uow)
        _Query.TimeEllapsed = _Query.TimeStop - _Query.TimeStart
        _Uow.CommitChanges()
        If TypeOf View Is DetailView Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
        Else
            CType(View, ListView).CollectionSource.Reload()
        End If
        GeneralFunction.GLOBAL_HAS_Audit = True
    End Sub
End Class
