' Runs the cash-register document screens (GLCassa) in an XAF view controller. OnActivated
' switches this controller's actions and several framework controllers on or off by view id and by
' the current document's IsEditable and IsStorno flags, and OnDeactivated switches them back.
' Entry rows are typed into the document's row_ fields and turned into GLRows by aToTable;
' aBackToRowEdit and aToTableD take them out again, matched by a shared GLRowsGUID. Finalizing
' checks dates and the cash balance, numbers the document, commits it, recalculates partner data
' through GLFunctions.ReconfigurePCI and, for non-HUF cassas, recomputes HUF values by a running
' average rate. Most handlers commit right after each change and then run ReconfigurePCI in a
' fresh UnitOfWork on the same data layer, so that step reads committed data.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.ExpressApp.Web.Editors.ASPx
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering.Helpers


Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports System.Data.SqlClient
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.ExpressApp.XtraReports.Web
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Utils

Partial Public Class GLCassaVC
    Inherits ViewController

    ''' <summary>
    ''' Progress events raised by the long-running loops. InitWork gives the range (minimum 1, step
    ''' 1, maximum = item count), DoWork fires once per processed item, and FinalWork fires when the
    ''' loop ends.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Int64, ByVal _Step As Int64, ByVal _Maximum As Int64)
    Public Event DoWork()
    Public Event FinalWork()

    ''' <summary>
    ''' Scratch list shared by aBackToRowEdit and aToTableD. Each clears it, fills it with the rows
    ''' of one entry and then deletes those rows, so nothing carries over between calls.
    ''' </summary>
    Protected selection As New ArrayList()

    ''' <summary>
    ''' InitializeComponent builds the designer-declared actions, and RegisterActions adds them to
    ''' this controller so their Execute handlers below fire.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    ''' <summary>
    ''' Every SetItemValue call here uses the same key, so each Active list holds one switch per
    ''' controller and a later call overrides an earlier one. The four actions below start switched
    ''' off and are turned back on only in the views that use them.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' These action fields live on this class, so the lookup goes through the frame's GLCassaVC
        ' instance rather than through Me.
        Me.Frame.GetController(Of GLCassaVC).aMakeEditable_GLCassa.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLCassaVC).aPrintCassaDocument.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLCassaVC).aRecalculateSelectedGLCassa.Active.SetItemValue("", False)
        Me.Frame.GetController(Of GLCassaVC).aStorno_GLCassa.Active.SetItemValue("", False)
        ' Read-only list of documents. Printing, reversal and reopening are offered here, and new
        ' or cloned documents are blocked.
        If View.Id = "GLCassa_ListView" Then
            Me.Frame.GetController(Of GLCassaVC).aPrintCassaDocument.Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLCassaVC).aStorno_GLCassa.Active.SetItemValue("", True)
            Me.Frame.GetController(Of GLCassaVC).aMakeEditable_GLCassa.Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        End If
        ' Editable list. Deleting is limited to documents without a document number, and partner
        ' balances are recalculated after each delete through GLCassa_DeleteAction_Executed.
        If View.Id = "GLCassa_ListView_Editable" Then
            ' The handler is attached on activation and detached in OnDeactivated, so it is not
            ' attached twice to the shared DeleteAction.
            AddHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executed, AddressOf GLCassa_DeleteAction_Executed
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            ' Only objects that match this criteria string can be deleted, which keeps numbered
            ' (finalized) documents out of the delete action.
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = "DocumentNumber=''"
        End If
        ' The pattern has no wildcard characters, so Like acts as a plain equality test on the
        ' view id. The row list inside the cassa detail view gets no link, new, delete, open or
        ' clone commands; rows are changed only through this controller's actions.
        If View.Id Like "GLHeader_GLRows_ListView_Cassa" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        ' Detail view of one document. The available commands depend on its state: finalized
        ' (IsEditable False), editable, or reversed (IsStorno True).
        If View.Id = "GLCassa_DetailView" Then
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Dim pgl As GLCassa = TryCast(Me.View.CurrentObject, GLCassa)
            If pgl Is Nothing Then Exit Sub
            ' A finalized document is read-only: saving, deleting, new documents and every
            ' row-editing action are switched off.
            If pgl.IsEditable = False Then
                Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                Me.Frame.GetController(Of GLCassaVC).aFinal_GLCassa.Active.SetItemValue("", False)
                Me.Frame.GetController(Of GLCassaVC).aFinalAndNew_GLCassa.Active.SetItemValue("", False)
                Me.Frame.GetController(Of GLCassaVC).aBackToRowEdit_GLCassa.Active.SetItemValue("", False)
                Me.Frame.GetController(Of GLCassaVC).aToTable_GLCassa.Active.SetItemValue("", False)
                Me.Frame.GetController(Of GLCassaVC).aToTableD_GLCassa.Active.SetItemValue("", False)
                Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Else
                Me.Frame.GetController(Of GLCassaVC).aStorno_GLCassa.Active.SetItemValue("", False)
                If pgl.DocumentNumber IsNot Nothing Then
                    If pgl.DocumentNumber <> "" Then
                        Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                    End If
                End If
            End If
            ' A reversed document stays locked whether or not it is editable, and cannot be
            ' reversed a second time.
            If pgl.IsStorno = True Then
                Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                Me.Frame.GetController(Of GLCassaVC).aStorno_GLCassa.Active.SetItemValue("", False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Undoes what OnActivated switched for the same view id, so controllers shared through the
    ''' frame are usable again in the next view.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "GLCassa_ListView" Then
            Me.Frame.GetController(Of GLCassaVC).aPrintCassaDocument.Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLCassaVC).aRecalculateSelectedGLCassa.Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of GLCassaVC).aStorno_GLCassa.Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLCassaVC).aMakeEditable_GLCassa.Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If
        ' Detaches the delete hook and removes the delete criteria that were set only for the
        ' editable list.
        If View.Id = "GLCassa_ListView_Editable" Then
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executed, AddressOf GLCassa_DeleteAction_Executed
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = Nothing
        End If
        If View.Id Like "GLHeader_GLRows_ListView_Cassa" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        ' Reads the current object again to decide which switches to set back. If there is no
        ' GLCassa, the exit happens after only the clone and delete switches are restored.
        If View.Id = "GLCassa_DetailView" Then
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Dim pgl As GLCassa = TryCast(Me.View.CurrentObject, GLCassa)
            If pgl Is Nothing Then Exit Sub
            If pgl.IsEditable = False Then
                Me.Frame.GetController(Of GLCassaVC).aMakeEditable_GLCassa.Active.SetItemValue("", False)
                Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
                Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLCassaVC).aFinal_GLCassa.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLCassaVC).aFinalAndNew_GLCassa.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLCassaVC).aBackToRowEdit_GLCassa.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLCassaVC).aToTable_GLCassa.Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLCassaVC).aToTableD_GLCassa.Active.SetItemValue("", True)
                Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Else
                Me.Frame.GetController(Of GLCassaVC).aStorno_GLCassa.Active.SetItemValue("", True)
                If pgl.DocumentNumber IsNot Nothing Then
                    If pgl.DocumentNumber <> "" Then
                        Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                    End If
                End If
            End If
            If pgl.IsStorno = True Then
                Me.Frame.GetController(Of GLCassaVC).aMakeEditable_GLCassa.Active.SetItemValue("", True)
                Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
                Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                Me.Frame.GetController(Of GLCassaVC).aStorno_GLCassa.Active.SetItemValue("", True)
            End If


        End If
    End Sub
    ''' <summary>
    ''' Turns the entry typed into the row_ fields into one or two GLRows. It checks the partner's
    ''' monthly cash limit, picks the debit (_cha) and credit (_chaP) accounts by direction and cash
    ''' type, splits out VAT when a non-zero rate is set, commits, recalculates partner data and
    ''' clears the entry fields for the next row.
    ''' </summary>
    Private Sub aToTable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_GLCassa.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' pgl and pGLHeader are the same selected object. The second typed reference is used for
        ' the header-level row_ properties passed to AddGLRows.
        Dim pgl As GLCassa = TryCast(View.SelectedObjects(0), GLCassa)
        ' All rows made by this call share this GUID, so the net row and its VAT row can later be
        ' found and removed together.
        Dim pGLHeader As GLHeader = TryCast(View.SelectedObjects(0), GLHeader)
        Dim _glrows As GLRows
        Dim _cha, _chaP As ChartOfAccounts
        Dim _tvat As eGLRowsTypeVAT
        Dim _newGLRowsGuid As Guid = Guid.NewGuid

        ' Used only in the VAT split: the _NetAmount* variables hold the gross amount and its VAT
        ' part, and _Amount* hold the net part.
        Dim _AmountHUF As Double = 0
        Dim _NetAmountHUF As Double = 0
        Dim _NetAmountVATHUF As Double = 0

        Dim _AmountDEV As Double = 0
        Dim _NetAmountDEV As Double = 0
        Dim _NetAmountVATDEV As Double = 0

        ' The monthly check runs only for partner entries. The amount goes into the inflow or
        ' outflow argument depending on direction. If the check returns False, the user must
        ' answer Yes to continue; No, Cancel or closing the box leaves without creating rows.
        If Not pgl.row_PartnerType = ePartnerType.eNotSet Then
            If pgl.CashMoveType = eCashMoveType.eIn Then
                If pgl.CheckIfPartnerCashFlowsInMonthGreaterThan1500000(_ObjectSpace, pgl, pgl.row_Customer, pgl.DateExecution, pgl.row_AmountHUF, 0) = False Then
                    If MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\GLCassa", "PartnerCashFlowsInMonthGreaterThan1500000")), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNoCancel + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                        Exit Sub
                    End If
                End If
            Else
                If pgl.CheckIfPartnerCashFlowsInMonthGreaterThan1500000(_ObjectSpace, pgl, pgl.row_Customer, pgl.DateExecution, 0, pgl.row_AmountHUF) = False Then
                    If MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\GLCassa", "PartnerCashFlowsInMonthGreaterThan1500000")), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNoCancel + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' The new row is created in the view's object space, so it is saved by the CommitChanges
        ' below together with the rest of the document.
        _glrows = _ObjectSpace.CreateObject(Of GLRows)()
        Dim tct As eCashType
        Dim teve As eTransactionType
        Dim tep As ePartnerType
        ' Inflow: the cash account is debited (_cha) and the partner or other account is credited
        ' (_chaP), and the amounts go to the In and Credit fields.
        If pgl.CashMoveType = eCashMoveType.eIn Then
            _glrows.InAmountHUF = pgl.row_AmountHUF
            _glrows.InAmountDEV = pgl.row_AmountDEV
            _glrows.InAmountDEV2 = pgl.row_AmountDEV2
            _glrows.CurrencyRate2 = pgl.row_CurrencyRate2
            ' The year of the execution date selects which chart of accounts is used for the
            ' cassa.
            _cha = pgl.LiquidAssets_Cassa.GetChartOfAccounts(pgl.DateExecution.Year, 0)
            teve = eTransactionType.ePartnerCredit
            _glrows.CreditAmountHUF = pgl.row_AmountHUF
            _glrows.CreditAmountDEV = pgl.row_AmountDEV
            _glrows.DebitAmountHUF = 0
            _glrows.DebitAmountDEV = 0
            ' Partner inflow: receivables use the customer's out-mode account and other partner
            ' types the in-mode account. With no connection info the out-mode account is used and
            ' tep keeps its prior value.
            If pgl.row_CashType = eCashType.ePartner Then
                If pgl.row_ConnectInfo <> "" Then
                    If pgl.row_PartnerType = ePartnerType.eReceivables Then
                        tep = pgl.row_PartnerType
                        _chaP = pgl.row_Customer.CustomersGLParameters.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eOut)

                    Else
                        tep = pgl.row_PartnerType
                        _chaP = pgl.row_Customer.CustomersGLParameters.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eIn)
                    End If
                Else
                    _chaP = pgl.row_Customer.CustomersGLParameters.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eOut)
                End If
            Else
                ' A non-partner inflow credits the account chosen directly on the entry, with no
                ' partner type.
                teve = eTransactionType.eNormalCredit
                tep = ePartnerType.eNotSet
                _chaP = pgl.row_ChartOfAccounts
            End If
        Else
            ' Outflow mirrors the inflow case: the cash account moves to the credit side (_chaP),
            ' the counter account goes to the debit side (_cha), and the amounts go to the Out and
            ' Debit fields.
            _glrows.OutAmountHUF = pgl.row_AmountHUF
            _glrows.OutAmountDEV = pgl.row_AmountDEV
            _glrows.OutAmountDEV2 = pgl.row_AmountDEV2
            _glrows.CurrencyRate2 = pgl.row_CurrencyRate2
            _cha = Nothing
            _chaP = pgl.LiquidAssets_Cassa.GetChartOfAccounts(pgl.DateExecution.Year, 0)
            teve = eTransactionType.ePartnerDebit
            _glrows.CreditAmountHUF = 0
            _glrows.CreditAmountDEV = 0
            _glrows.DebitAmountHUF = pgl.row_AmountHUF
            _glrows.DebitAmountDEV = pgl.row_AmountDEV
            ' Partner outflow uses the same account choice as inflow, but on the debit side.
            If pgl.row_CashType = eCashType.ePartner Then
                If pgl.row_ConnectInfo <> "" Then
                    If pgl.row_PartnerType = ePartnerType.eReceivables Then
                        tep = pgl.row_PartnerType
                        _cha = pgl.row_Customer.CustomersGLParameters.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eOut)
                    Else
                        tep = pgl.row_PartnerType
                        _cha = pgl.row_Customer.CustomersGLParameters.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eIn)
                    End If
                Else
                    _cha = pgl.row_Customer.CustomersGLParameters.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eOut)
                End If
            Else
                teve = eTransactionType.eNormalDebit
                tep = ePartnerType.eNotSet
                _cha = pgl.row_ChartOfAccounts
            End If

        End If



        _newGLRowsGuid = Guid.NewGuid
        ' Partner entries are posted as a single net row with no VAT, cost or controlling data;
        ' those arguments are passed as Nothing.
        If pgl.row_CashType = eCashType.ePartner Then
            tct = eCashType.ePartner
            _tvat = eGLRowsTypeVAT.eNettoRow
            _glrows.AddGLRows(pGLHeader, _cha, _chaP, pgl.row_AmountDEV, pGLHeader.row_AmountHUF, pgl.LiquidAssets_Cassa, pgl.row_Customer, pgl.DateExecution, Nothing, pGLHeader.row_NoteRows, Nothing, Nothing, Nothing, Nothing, Nothing, pgl.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, _newGLRowsGuid, teve, tct, pgl.row_PartnerType)
        Else
            ' eCorrectionHUF entries are stored as eNormal rows. A missing VAT code and a VAT code
            ' whose KeyValue is 0 both give one net row.
            If pgl.row_CashType = eCashType.eNormal Or pgl.row_CashType = eCashType.eCorrectionHUF Then
                tct = eCashType.eNormal
                If pgl.row_VAT Is Nothing Then
                    _tvat = eGLRowsTypeVAT.eNettoRow
                    _glrows.AddGLRows( _
                        pGLHeader, _
                        _cha, _
                        _chaP, _
                        pgl.row_AmountDEV, _
                        pGLHeader.row_AmountHUF, _
                        pgl.LiquidAssets_Cassa, _
                        pgl.row_Customer, _
                        pgl.DateExecution, _
                        pGLHeader.row_VAT, _
                        pGLHeader.row_NoteRows, _
                        pgl.row_UniqueObjects, _
                        pGLHeader.row_Controlling, _
                        pGLHeader.row_JobNumberObjects, _
                        pGLHeader.row_CostPlace, _
                        pgl.row_CostHolder, _
                        pgl.row_ConnectInfo, _
                        _tvat, _newGLRowsGuid, teve, tct, tep)
                Else
                    ' A VAT code with KeyValue 0 is treated like no VAT: the full amount goes into
                    ' one net row.
                    If pgl.row_VAT.KeyValue = 0 Then
                        _tvat = eGLRowsTypeVAT.eNettoRow
                        _glrows.AddGLRows( _
                            pGLHeader, _
                            _cha, _
                            _chaP, _
                            pgl.row_AmountDEV, _
                            pGLHeader.row_AmountHUF, _
                            pgl.LiquidAssets_Cassa, _
                            pgl.row_Customer, _
                            pgl.DateExecution, _
                            pGLHeader.row_VAT, _
                            pGLHeader.row_NoteRows, _
                            pgl.row_UniqueObjects, _
                            pGLHeader.row_Controlling, _
                            pGLHeader.row_JobNumberObjects, _
                            pGLHeader.row_CostPlace, _
                            pgl.row_CostHolder, _
                            pgl.row_ConnectInfo, _
                            _tvat, _newGLRowsGuid, teve, tct, tep)
                    Else
                        ' The entered amount is taken as gross. VAT = round(gross / (rate + 100) *
                        ' rate) to whole units, away from zero. Example: 12700 HUF at 27 gives
                        ' 12700 / 127 * 27 = 2700 VAT and 10000 net. DEV is split the same way.
                        _NetAmountDEV = pgl.row_AmountDEV
                        _NetAmountHUF = pgl.row_AmountHUF
                        ' Rounding to 0 decimals also applies to the DEV amount on the next line,
                        ' so foreign-currency VAT comes out in whole units.
                        _NetAmountVATHUF = Math.Round(_NetAmountHUF / (pgl.row_VAT.KeyValuePercent + 100) * (pgl.row_VAT.KeyValuePercent), 0, MidpointRounding.AwayFromZero)

                        _NetAmountVATDEV = Math.Round(_NetAmountDEV / (pgl.row_VAT.KeyValuePercent + 100) * (pgl.row_VAT.KeyValuePercent), 0, MidpointRounding.AwayFromZero)
                        ' Net is gross minus the rounded VAT, so net plus VAT always equals the
                        ' entered gross, with no rounding gap.
                        _AmountDEV = _NetAmountDEV - _NetAmountVATDEV
                        _AmountHUF = _NetAmountHUF - _NetAmountVATHUF
                        ' The In or Out amounts set earlier held the gross value; they are
                        ' replaced by the net part before the net row is added.
                        If pgl.CashMoveType = eCashMoveType.eIn Then
                            _glrows.InAmountHUF = _AmountHUF
                            _glrows.InAmountDEV = _AmountDEV
                        Else
                            _glrows.OutAmountHUF = _AmountHUF
                            _glrows.OutAmountDEV = _AmountDEV
                        End If

                        _tvat = eGLRowsTypeVAT.eNettoRow
                        _glrows.AddGLRows( _
                            pGLHeader, _
                            _cha, _
                            _chaP, _
                            _AmountDEV, _
                            _AmountHUF, _
                            pgl.LiquidAssets_Cassa, _
                            pgl.row_Customer, _
                            pgl.DateExecution, _
                            pGLHeader.row_VAT, _
                            pGLHeader.row_NoteRows, _
                            pgl.row_UniqueObjects, _
                            pGLHeader.row_Controlling, _
                            pGLHeader.row_JobNumberObjects, _
                            pGLHeader.row_CostPlace, _
                            pgl.row_CostHolder, _
                            pgl.row_ConnectInfo, _
                            _tvat, _newGLRowsGuid, teve, tct, tep)
                        'VAT
                        _glrows = _ObjectSpace.CreateObject(Of GLRows)()
                        ' The second row carries only the VAT part, in the same direction as the
                        ' net row.
                        If pgl.CashMoveType = eCashMoveType.eIn Then
                            _glrows.InAmountHUF = _NetAmountVATHUF
                            _glrows.InAmountDEV = _NetAmountVATDEV
                        Else
                            _glrows.OutAmountHUF = _NetAmountVATHUF
                            _glrows.OutAmountDEV = _NetAmountVATDEV
                        End If
                        ' VAT row accounts: for inflow the cash account is debited and the VAT
                        ' out-mode account credited; for outflow the VAT in-mode account is
                        ' debited and the cash account credited.
                        _tvat = eGLRowsTypeVAT.eVATRow
                        ' row_VAT cannot be Nothing in this branch, so this check always passes
                        ' here.
                        If pgl.row_VAT IsNot Nothing Then
                            If pgl.CashMoveType = eCashMoveType.eIn Then
                                _chaP = pgl.row_VAT.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eOut)
                                _cha = pgl.LiquidAssets_Cassa.GetChartOfAccounts(pgl.DateExecution.Year, 0)
                            Else
                                _chaP = pgl.LiquidAssets_Cassa.GetChartOfAccounts(pgl.DateExecution.Year, 0)
                                _cha = pgl.row_VAT.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eIn)
                            End If
                        End If
                        ' For an inverse VAT code on an outflow, both sides are VAT accounts
                        ' (in-mode debit, out-mode credit), so the VAT row does not touch the cash
                        ' account. An inverse code on an inflow keeps the accounts set above.
                        If pgl.row_VAT.InversState = True Then
                            If pgl.CashMoveType = eCashMoveType.eIn Then


                            Else
                                _chaP = pgl.row_VAT.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eOut)
                                _cha = pgl.row_VAT.GetChartOfAccounts(pgl.DateExecution.Year, eVATMode.eIn)

                            End If
                        End If
                        ' The VAT row reuses _newGLRowsGuid, tying it to the net row for later row
                        ' editing and deletion.
                        _glrows.AddGLRows( _
                            pGLHeader, _
                            _cha, _
                            _chaP, _
                            _NetAmountVATDEV, _
                            _NetAmountVATHUF, _
                            pgl.LiquidAssets_Cassa, _
                            pgl.row_Customer, _
                            pgl.DateExecution, _
                            pGLHeader.row_VAT, _
                            pGLHeader.row_NoteRows, _
                            pgl.row_UniqueObjects, _
                            pGLHeader.row_Controlling, _
                            pGLHeader.row_JobNumberObjects, _
                            pGLHeader.row_CostPlace, _
                            pgl.row_CostHolder, _
                            pgl.row_ConnectInfo, _
                            _tvat, _newGLRowsGuid, teve, tct, tep)

                    End If
                End If
            End If
        End If
        ' The rows must be committed before the GUID query and ReconfigurePCI, because
        ' ReconfigurePCI works through a separate UnitOfWork that sees only committed data.
        _ObjectSpace.CommitChanges()
        ' Finds every row created by this call, which is one row or a net and VAT pair.
        Dim _glrowscol As New XPCollection(Of GLRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, _ObjectSpace.Session, CriteriaOperator.Parse("GLRowsGUID=?", _newGLRowsGuid))
        ' One UnitOfWork is shared by the partner recalculations of all rows of this entry.
        Dim _trans = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        For Each _glrows In _glrowscol
            GLFunctions.ReconfigurePCI(_trans, _glrows.GLHeader.CustomersFrom, _glrows.Customer, _glrows.PartnerType, _glrows.ConnectInfo)
        Next
        ' Clears the entry fields so the next row starts empty. Account, VAT, cost and cash-type
        ' fields are kept for reuse.
        pgl.row_AmountDEV = 0
        pgl.row_AmountHUF = 0
        pgl.row_PCIGroup = Nothing
        pgl.row_Customer = Nothing
        pgl.row_ConnectInfo = ""
        pgl.row_AmountDEV2 = 0
        pgl.row_CurrencyRate2 = 0

        ' Looks up this action in the application model. If its extender names a FocusItem, focus
        ' moves to that detail-view item so the user can type the next row at once.
        For Each iaction As IModelAction In Me.Application.Model.ActionDesign.Actions
            If iaction.Id = e.Action.Id Then

                ' The TryCast to DetailView assumes this action runs in a detail view.
                Dim _IExtender As IModelActionExtender = TryCast(iaction, IModelActionExtender)
                If _IExtender IsNot Nothing Then
                    If Not String.IsNullOrEmpty(_IExtender.FocusItem) Then
                        Dim item As ViewItem = TryCast(View, DetailView).FindItem(_IExtender.FocusItem)
                        If item IsNot Nothing Then
                            item.Control.Focus()
                        End If
                    End If
                End If
                Exit For
            End If
        Next

        ' Refresh reloads the view so the new rows and the cleared entry fields are shown.
        Me.View.Refresh()

    End Sub
    ''' <summary>
    ''' Finalizes the document, then closes the detail view.
    ''' </summary>
    Private Sub aFinal_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinal_GLCassa.Execute
        Call GLCassa_Final(e)
        View.Close(False)
    End Sub


    ''' <summary>
    ''' Reverses a finalized document: it zeroes the totals and deletes all its rows, after checking
    ''' that the cassa would not go negative.
    ''' </summary>
    Private Sub aStorno_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorno_GLCassa.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _GLCassa As GLCassa = TryCast(View.SelectedObjects(0), GLCassa)
        Dim Row As GLRows
        If _GLCassa IsNot Nothing Then
            ' A row tied to an exchange-rate settlement blocks the reversal. The check runs before
            ' the state check, so it applies in every state.
            For Each Row In _GLCassa.GLRows
                If Row.GLRowsRateDiff IsNot Nothing Then Throw New Exception("*Nem lehet a sort törölni mert van árfolyam elszámolás !")
            Next
            ' Only finalized documents that are not already reversed go through; others are
            ' ignored silently.
            If _GLCassa.IsStorno = False And _GLCassa.IsEditable = False Then
                ' Each row is assigned the document's cassa before the balance check, so the check
                ' sees the rows against this cassa.
                For Each Row In _GLCassa.GLRows
                    Row.LiquidAssets = _GLCassa.LiquidAssets_Cassa
                Next
                ' CheckIsNegativeifStorno returns a date. Any value after 1980-01-01 is the day
                ' the cassa would go negative; an earlier value means no problem.
                Dim dovalue As Date = _GLCassa.CheckIsNegativeifStorno(_ObjectSpace, _GLCassa)
                ' On failure the row assignments above are rolled back before the exception, so no
                ' changes are left pending.
                If dovalue > #1/1/1980# Then
                    _ObjectSpace.Rollback()

                    Throw New Exception("*Ezzel a tranzakcióval a pénztár mínuszba menne a következő napon: " + Format(dovalue, "yyyy.MM.dd"))
                Else
                    ' The reversal keeps the document but zeroes its four totals and deletes its
                    ' ledger rows.
                    _GLCassa.IsStorno = True

                    _GLCassa.TotalInAmountDEV = 0
                    _GLCassa.TotalInAmountHUF = 0
                    _GLCassa.TotalOutAmountDEV = 0
                    _GLCassa.TotalOutAmountHUF = 0
                    ' Rows are fetched by header Oid in transaction mode, so pending in-memory
                    ' changes are included.
                    Dim _GLRowsC As New XPCollection(Of GLRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, _ObjectSpace.Session, CriteriaOperator.Parse("GLHeader.Oid=?", _GLCassa.Oid))
                    _ObjectSpace.Delete(_GLRowsC)
                    _ObjectSpace.CommitChanges()
                    ' The list is refreshed only when the refresh action is enabled in the current
                    ' frame.
                    If Me.Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stops a finalized master document from accepting new rows by switching off aToTable.
    ''' </summary>
    Private Sub cs_MasterObjectChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim _pgl As GLCassa = TryCast(DirectCast(sender, PropertyCollectionSource).MasterObject, GLCassa)
        If _pgl.IsEditable = False Then
            Me.Frame.GetController(Of GLCassaVC).aToTable_GLCassa.Active.SetItemValue("", False)
        End If
    End Sub
#Region "Korrekciós metódusok."
    ''' <summary>
    ''' Reopens one finalized document for editing, as long as no other reopened document exists for
    ''' the same cassa.
    ''' </summary>
    Private Sub aMakeEditable_GLCassa_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aMakeEditable_GLCassa.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _GLCassa As GLCassa = TryCast(View.SelectedObjects(0), GLCassa)
        Dim _NewObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        If _GLCassa IsNot Nothing Then
            ' A reopened document is one that is editable but already numbered. The final True
            ' makes the search include uncommitted changes in the object space.
            Dim _GLCassaEdit As GLCassa = _ObjectSpace.FindObject(Of GLCassa)(CriteriaOperator.Parse("IsEditable=True and DocumentNumber<>'' and LiquidAssets_Cassa=?", _GLCassa.LiquidAssets_Cassa), True)
            If _GLCassaEdit IsNot Nothing Then
                Throw New Exception("*Nem lehet szerkesztésre beállítani, mert van már szerkeszthetésre vissza állított, korábban véglegesített bizonylat. Előbb ezt kell véglegesíteni !")
            End If
            ' The flag is committed in the list's object space. The detail view then opens in a
            ' new object space and reloads the document from there.
            _GLCassa.IsEditable = True
            _ObjectSpace.CommitChanges()
            ' The detail view works on its own copy, so its edits are separate from the list's
            ' object space until saved.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_NewObjectSpace, "GLCassa_DetailView", True, _NewObjectSpace.GetObject(Of GLCassa)(_GLCassa))
        End If
    End Sub
    ''' <summary>
    ''' Finalizes the current document and opens a new, empty one in the same window with its header
    ''' data already filled in.
    ''' </summary>
    Private Sub aFinalAndNew_GLCassa_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalAndNew_GLCassa.Execute
        GLCassa_Final(e)
        Dim _NewObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' The finalized document is committed by GLCassa_Final, so the new object space can load
        ' it.
        Dim _NewGLCassa As GLCassa = TryCast(_NewObjectSpace.GetObject(TryCast(e.SelectedObjects(0), GLCassa)), GLCassa)
        ' The new document copies partner, cassa and cash handler. Its creation, payment and
        ' execution dates all take the old document's execution date.
        Dim _newdet As GLCassa = _NewObjectSpace.CreateObject(Of GLCassa)()
        _newdet.CustomersFrom = _NewGLCassa.CustomersFrom
        _newdet.LiquidAssets_Cassa = _NewGLCassa.LiquidAssets_Cassa
        _newdet.CashHandler = _NewGLCassa.CashHandler
        _newdet.DateExecution = _NewGLCassa.DateExecution
        _newdet.DateCreated = _NewGLCassa.DateExecution
        _newdet.DatePayment = _NewGLCassa.DateExecution
        ' Uses the current view's detail model id, so the new document opens with the same layout.
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(_NewObjectSpace, TryCast(View.Model, IModelDetailView).Id, True, _newdet)
        e.ShowViewParameters.TargetWindow = TargetWindow.Current
    End Sub
    ''' <summary>
    ''' Finalizes the selected document: it checks rows, dates and balance, assigns a number, locks
    ''' the document, updates partner data and exchange values, recalculates totals with rounding
    ''' and prints.
    ''' </summary>
    Private Sub GLCassa_Final(ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)
        If View.SelectedObjects.Count > 0 Then
            Dim _GLCassa As GLCassa = TryCast(e.SelectedObjects(0), GLCassa)
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim auditEntryCollection As XPCollection(Of AuditDataItemPersistent) = AuditedObjectWeakReference.GetAuditTrail(_ObjectSpace.Session, _GLCassa)

            If _GLCassa Is Nothing Then Exit Sub
            ' A document with no rows cannot be finalized.
            If _GLCassa.GLRows.Count <= 0 Then Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\GLCassa", "NoGLRows")))

            ' Nothing is turned into an empty string so the later empty-string tests treat a
            ' missing number as not numbered.
            If _GLCassa.DocumentNumber Is Nothing Then _GLCassa.DocumentNumber = ""

            'Bizonylatok közbeni dátumellenőrzés kivétele
            If _GLCassa.LiquidAssets_Cassa.NoTimeCheck = False Then
                ' Date order is enforced only the first time a document is finalized. A reopened,
                ' already numbered document skips these checks but still goes through the balance
                ' check.
                If _GLCassa.DocumentNumber = "" Then
                    ' Looks for finalized documents of the same cassa, direction and year dated
                    ' from the next day onward. For a document dated day D, a finalized one dated
                    ' D+1 or later blocks finalizing, because the threshold is midnight of D plus
                    ' 1440 minutes.
                    Dim _GLCassaC As New XPCollection(Of GLCassa)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, _
                                                                  _ObjectSpace.Session, _
                                                                  CriteriaOperator.Parse("LiquidAssets_Cassa=? and CashMoveType=? and DateExecution >= ? and IsEditable=False and GetYear(DateExecution)=?", _
                                                                                         _GLCassa.LiquidAssets_Cassa, _
                                                                                         _GLCassa.CashMoveType, _
                                                                                         DateAdd(DateInterval.Minute, 1440, _GLCassa.DateExecution.Date), _
                                                                                         _GLCassa.DateExecution.Date.Year))
                    If _GLCassaC.Count > 0 Then
                        Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\GLCassa", "DateIsOlderThanLastDate")))
                    End If
                    ' The execution date may not be later than the database server's current date.
                    If _GLCassa.DateExecution.Date > GeneralFunction.GetSQLTime(_ObjectSpace.Session).Date Then
                        Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\GLCassa", "DateIsNewerThanNow")))
                    End If
                End If
                ' Same rule as in aStorno: a returned date after 1980-01-01 marks the day the
                ' balance would go below zero.
                Dim dovalue As Date = _GLCassa.CheckIsNegative(_ObjectSpace, _GLCassa.LiquidAssets_Cassa, _GLCassa)
                If dovalue > #1/1/1980# Then
                    Throw New Exception("*Nem mehet a pénztár mínuszba ! Dátum : " + Format(dovalue, "yyyy.MM.dd"))
                End If
            End If
            ' A number is assigned only once, from the cassa's inflow or outflow number generator,
            ' for the year of the execution date. Cassas flagged NoDocumentNumber stay unnumbered.
            If _GLCassa.DocumentNumber = "" And _GLCassa.LiquidAssets_Cassa.NoDocumentNumber = False Then
                Dim _year As String = _GLCassa.DateExecution.Year.ToString
                If _GLCassa.CashMoveType = eCashMoveType.eIn Then
                    _GLCassa.DocumentNumber = _GLCassa.LiquidAssets_Cassa.NumberGeneratorIn.GetNewNumber(_GLCassa.LiquidAssets_Cassa.NumberGeneratorIn, _year, "")
                Else
                    _GLCassa.DocumentNumber = _GLCassa.LiquidAssets_Cassa.NumberGeneratorOut.GetNewNumber(_GLCassa.LiquidAssets_Cassa.NumberGeneratorOut, _year, "")

                End If

            End If

            ' Locks the document, and every row takes the execution date as its VAT date.
            _GLCassa.IsEditable = False
            Dim _GLR As GLRows
            ' Rows take their VAT date from the document, so later reports use the execution date.
            For Each _GLR In _GLCassa.GLRows
                _GLR.DateVAT = _GLCassa.DateExecution
            Next


            ' Committing first lets the ReconfigurePCI calls, which use their own UnitOfWork, read
            ' the finalized rows.
            _ObjectSpace.CommitChanges()
            Dim _trans As UnitOfWork
            ' A new UnitOfWork is made for each row's partner recalculation.
            For Each _GLR In _GLCassa.GLRows
                _trans = New UnitOfWork(_ObjectSpace.Session.DataLayer)
                GLFunctions.ReconfigurePCI(_trans, _GLR.GLHeader.CustomersFrom, _GLR.Customer, _GLR.PartnerType, _GLR.ConnectInfo)
            Next

            ' For foreign-currency cassas the HUF values of the year's finalized rows are
            ' recomputed by the running average rate.
            If _GLCassa.CurrencyName.ShortName <> "HUF" Then
                'Árfolyamátlag számítás
                Dim _Traz As UnitOfWork = New UnitOfWork(_ObjectSpace.Session.DataLayer)
                ' Works on a separate UnitOfWork, so its changes reach this object space only
                ' after they are committed to the database.
                GenerateCurrencyRateAverageStart(_Traz, _GLCassa.DateExecution.Year, _GLCassa)
            End If
            ' Totals are recalculated before and after CreateRoundingRow, because the rounding row
            ' is computed from the first totals and then changes them.
            _GLCassa.RecalculateTotal(_GLCassa, _ObjectSpace, True)
            _GLCassa.CreateRoundingRow(_GLCassa, _ObjectSpace)
            _GLCassa.RecalculateTotal(_GLCassa, _ObjectSpace, True)
            ' Printing is skipped for cassas flagged NoPrint.
            If _GLCassa.LiquidAssets_Cassa.NoPrint = False Then
                _GLCassa.PrintCassaDocument(_GLCassa, _ObjectSpace, Frame)

            End If
        Else
            Throw New Exception("*A kifizetni kívánt összeg meghaladja a kasszában lévőt!!")
        End If
    End Sub

#End Region
#Region "GLCassaDetailView"

    ''' <summary>
    ''' Prints the first selected document. The catch rethrows unchanged, so errors reach the
    ''' caller.
    ''' </summary>
    Private Sub aPrintCassaDocument_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintCassaDocument.Execute
        Try
            If e.SelectedObjects.Count > 0 Then
                Dim _GLCassa As GLCassa = TryCast(e.SelectedObjects(0), GLCassa)
                _GLCassa.PrintCassaDocument(_GLCassa, TryCast(View.ObjectSpace, XPObjectSpace), Frame)
            End If
        Catch ex As Exception
            Throw

        End Try
    End Sub
    ''' <summary>
    ''' Recalculates and stores the totals of every selected document.
    ''' </summary>
    Private Sub aRecalculateSelectedGLCassa_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRecalculateSelectedGLCassa.Execute
        Dim _ObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim _GLCassa As GLCassa
        For Each _GLCassa In e.SelectedObjects
            _GLCassa.RecalculateTotal(_GLCassa, _ObjectSpace, True)
        Next
    End Sub
    ''' <summary>
    ''' Moves an entry back from the row table into the row_ entry fields and deletes its ledger
    ''' rows. Net and VAT rows are summed back into one gross amount.
    ''' </summary>
    Private Sub aBackToRowEdit_GLCassa_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToRowEdit_GLCassa.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _GLCassa As GLCassa = TryCast(View.SelectedObjects(0), GLCassa)
        ' The entry is the current row of the GLRows list editor inside this detail view.
        Dim _ListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("GLRows"), ListPropertyEditor)
        Dim _GLRows As GLRows = TryCast(_ListPropertyEditor.ListView.CurrentObject, GLRows)

        Dim _AmountHUF As Double = 0
        Dim _AmountDEV As Double = 0

        Dim _Customersfrom As CustomersFrom
        Dim _Customers As Customers
        Dim _PartnerType As ePartnerType
        Dim _ConnectInfo As String

        ' Nothing happens when no row is focused. A row tied to an exchange-rate settlement cannot
        ' be taken back.
        If _GLRows IsNot Nothing Then
            If _GLRows.GLRowsRateDiff IsNot Nothing Then Throw New Exception("*Nem lehet a sort törölni mert van árfolyam elszámolás !")
            ' The second currency starts as the document currency and may be replaced below by the
            ' partner group's account currency.
            _GLCassa.row_CurrencyName2 = _ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", _GLCassa.CurrencyName.ShortName))
            Dim _PCIgroup As PCIGroup

            ' For a normal row the entry account is the counter account: the credit account when
            ' the row is an inflow (InAmountHUF > 0), otherwise the debit account.
            If _GLRows.CashType = eCashType.eNormal Then
                _GLCassa.row_CashType = eCashType.eNormal
                If _GLRows.InAmountHUF > 0 Then
                    _GLCassa.row_ChartOfAccounts = _GLRows.CreditChartOfAccounts
                Else
                    _GLCassa.row_ChartOfAccounts = _GLRows.DebitChartOfAccounts
                End If

            Else
                ' A partner row is restored by finding its partner group by partner source,
                ' customer, partner type and connection info, including uncommitted changes.
                _GLCassa.row_CashType = eCashType.ePartner
                _PCIgroup = _ObjectSpace.FindObject(Of PCIGroup)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=? and ConnectInfo=?", _GLRows.GLHeader.CustomersFrom, _GLRows.Customer, _GLRows.PartnerType, _GLRows.ConnectInfo), True)
                _GLCassa.row_PCIGroup = _PCIgroup
                ' The group's account currency becomes the second currency if a matching
                ' CurrencyName exists; otherwise the document currency is used again.
                If _PCIgroup.CurrencyName_Account IsNot Nothing Then
                    _GLCassa.row_CurrencyName2 = _ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", _PCIgroup.CurrencyName_Account.ShortName))
                    If _GLCassa.row_CurrencyName2 Is Nothing Then
                        _GLCassa.row_CurrencyName2 = _ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", _GLCassa.CurrencyName.ShortName))

                    End If
                End If
            End If
            ' Copies the row's partner, VAT and cost data back into the entry fields so aToTable
            ' can post the entry again.
            _GLCassa.row_Customer = _GLRows.Customer
            _GLCassa.row_ConnectInfo = _GLRows.ConnectInfo
            _GLCassa.row_VAT = _GLRows.VAT
            _GLCassa.row_Controlling = _GLRows.Controlling
            _GLCassa.row_CostHolder = _GLRows.CostHolder
            _GLCassa.row_CostPlace = _GLRows.CostPlace
            _GLCassa.row_JobNumberObjects = _GLRows.JobNumberObjects
            _GLCassa.row_UniqueObjects = _GLRows.UniqueObjects
            _GLCassa.row_NoteRows = _GLRows.NoteRows

            'Ha van több sor ugyan azon a GLRowsGUID értékű sorok
            Dim _GLRowsC As New XPCollection(Of GLRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, _ObjectSpace.Session, CriteriaOperator.Parse("GLRowsGUID=?", _GLRows.GLRowsGUID))
            ' Rows with the same GUID form one entry: a net row and possibly a VAT row. Their
            ' amounts are summed, for example 10000 + 2700 = 12700, which restores the gross
            ' amount typed originally.
            Dim _GLRow As GLRows
            Dim _AmountHUFTableRows As Double = 0
            Dim _AmountDEVTableRows As Double = 0
            ' Rows are copied into selection before any delete, so the loop that deletes does not
            ' walk the collection it changes.
            selection.Clear()
            For Each _GLRow In _GLRowsC
                _AmountDEVTableRows += _GLRow.AmountDEV
                _AmountHUFTableRows += _GLRow.AmountHUF
                selection.Add(_GLRow)
            Next
            ' The summed gross amounts go back into the entry fields.
            _GLCassa.row_AmountDEV = _AmountDEVTableRows
            _GLCassa.row_AmountHUF = _AmountHUFTableRows
            ' Each row is deleted and committed by itself before its partner recalculation. The
            ' partner key is taken from the last payable or receivable row reached so far.
            For index As Integer = 0 To selection.Count - 1
                _GLRow = TryCast(selection(index), GLRows)
                If _GLRow.PartnerType = ePartnerType.ePayabels Or _GLRow.PartnerType = ePartnerType.eReceivables Then
                    _Customersfrom = _GLCassa.CustomersFrom
                    _Customers = _GLRow.Customer
                    _ConnectInfo = _GLRow.ConnectInfo
                    _PartnerType = _GLRow.PartnerType
                End If
                ' The delete is committed before ReconfigurePCI, so the recalculation no longer
                ' counts this row.
                _GLRow.Delete()
                _ObjectSpace.CommitChanges()
                Dim _trans = New UnitOfWork(_ObjectSpace.Session.DataLayer)
                GLFunctions.ReconfigurePCI(_trans, _Customersfrom, _Customers, _PartnerType, _ConnectInfo)
            Next
            Me.View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the focused entry's rows (net and VAT, matched by GUID) without copying them back
    ''' into the entry fields.
    ''' </summary>
    Private Sub aToTableD_GLCassa_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_GLCassa.Execute
        Dim _GLCassa As GLCassa = TryCast(View.SelectedObjects(0), GLCassa)
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _ListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("GLRows"), ListPropertyEditor)
        Dim _GLRow As GLRows = TryCast(_ListPropertyEditor.ListView.CurrentObject, GLRows)
        ' A row tied to an exchange-rate settlement cannot be removed.
        If _GLRow IsNot Nothing AndAlso _GLRow.GLRowsRateDiff IsNot Nothing Then Throw New Exception("*Nem lehet a sort törölni mert van árfolyam elszámolás !")

        If _GLRow IsNot Nothing Then


            ' The GUID groups the rows created by one aToTable or import call.
            Dim _GUID As Guid = _GLRow.GLRowsGUID
            Dim i As Int64
            selection.Clear()
            Dim _Row As GLRows

            Dim _Customersfrom As CustomersFrom = Nothing
            Dim _Customers As Customers = Nothing
            Dim _PartnerType As ePartnerType
            Dim _ConnectInfo As String = ""
            ' Matching rows are taken from the document's own row collection, not from a database
            ' query.
            For Each _Row In _GLCassa.GLRows
                If _Row.GLRowsGUID = _GUID Then

                    selection.Add(_Row)
                End If
            Next

            ' Same delete-commit-recalculate sequence as in aBackToRowEdit. The partner key
            ' persists from the last partner row reached, and starts empty.
            For i = 0 To selection.Count - 1
                _Row = TryCast(selection(CInt(i)), GLRows)

                ' Only payable and receivable rows update the partner key used by ReconfigurePCI.
                If _Row.PartnerType = ePartnerType.ePayabels Or _Row.PartnerType = ePartnerType.eReceivables Then
                    _Customersfrom = _GLCassa.CustomersFrom
                    _Customers = _Row.Customer
                    _ConnectInfo = _Row.ConnectInfo
                    _PartnerType = _Row.PartnerType
                End If
                ' Each row is deleted and committed on its own, then partner data is recalculated.
                _Row.Delete()
                _ObjectSpace.CommitChanges()
                Dim _trans = New UnitOfWork(_ObjectSpace.Session.DataLayer)
                GLFunctions.ReconfigurePCI(_trans, _Customersfrom, _Customers, _PartnerType, _ConnectInfo)


            Next
            Me.View.Refresh()
        End If
    End Sub
#End Region

#Region "Osztás"
    ''' <summary>
    ''' Builds the popup for dividing the selected row. A GLRowsDivideH helper is created in a new
    ''' object space and refers back to the row by Oid.
    ''' </summary>
    Private Sub aGLCassaDivideRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLCassaDivideRows.CustomizePopupWindowParams
        ' The helper lives in its own object space, so cancelling the popup leaves the row's
        ' object space untouched.
        Dim _NewObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _GLRowsDiv As GLRowsDivideH = _NewObjectSpace.CreateObject(Of GLRowsDivideH)()
        Dim _GLRow As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If _GLRow IsNot Nothing Then
            ' Partner rows also carry customer and partner type and use the connection-divide
            ' layout; other rows use the plain layout.
            If _GLRow.PartnerType = ePartnerType.ePayabels Or _GLRow.PartnerType = ePartnerType.eReceivables Then
                _GLRowsDiv.GLRows_Oid = _GLRow.Oid
                _GLRowsDiv.row_Customers = _NewObjectSpace.GetObject(Of Customers)(_GLRow.Customer)
                _GLRowsDiv.row_PartnerType = _GLRow.PartnerType
                e.View = Application.CreateDetailView(_NewObjectSpace, "GLRowsDivideH_DetailView_ConnectionDivide", False, _GLRowsDiv)
            Else
                _GLRowsDiv.GLRows_Oid = _GLRow.Oid
                e.View = Application.CreateDetailView(_NewObjectSpace, "GLRowsDivideH_DetailView", False, _GLRowsDiv)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the division from the popup's helper object to the selected row, in the view's
    ''' object space.
    ''' </summary>
    Private Sub aGLCassaDivideRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLCassaDivideRows.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _GLRowsDiv As GLRowsDivideH = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivideH)
        Dim _GLRow As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If _GLRow IsNot Nothing Then
            ' DivideRows receives both the row and the helper, so the split follows the values
            ' entered in the popup.
            _GLRow.DivideRows(_ObjectSpace, _GLRow, _GLRowsDiv, True)
        End If
    End Sub
#End Region

#Region "Árfolyamveszteség generálása"
    ''' <summary>
    ''' Rebuilds exchange-rate differences for the selected foreign-currency documents and commits
    ''' them all together.
    ''' </summary>
    Private Sub aGenerateGLCassRateDiff_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateGLCassRateDiff.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _GLCassa As GLCassa = TryCast(e.SelectedObjects(0), GLCassa)
        Dim _count As Int32 = 0
        For Each obj As Object In e.SelectedObjects
            _GLCassa = TryCast(obj, GLCassa)

            ' HUF documents are skipped; they have no rate difference.
            If _GLCassa.CurrencyName.ShortName <> "HUF" Then
                _GLCassa.Reconfigure_RateDiff(_ObjectSpace, _GLCassa)
            End If
        Next
        ' One commit covers the rate-difference changes of all selected documents.
        _ObjectSpace.CommitChanges()
        Me.View.Refresh()
    End Sub

#End Region

    ''' <summary>
    ''' Runs after the delete action in the editable list, recalculating partner data for the
    ''' deleted documents' partner rows.
    ''' </summary>
    Private Sub GLCassa_DeleteAction_Executed(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.ActionBaseEventArgs)
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _trans = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _GLCassa As GLCassa
        ' The event args are cast to SimpleActionExecuteEventArgs to reach the documents that were
        ' deleted.
        For Each _GLCassa In TryCast(e, SimpleActionExecuteEventArgs).SelectedObjects
            ' Only rows with a partner type are fetched. In transaction mode the query also sees
            ' uncommitted changes in the session.
            Dim _GLRowCollection = New XPCollection(Of GLRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, _ObjectSpace.Session, CriteriaOperator.Parse("PartnerType<>'eNotSet' and GLHeader.Oid=?", _GLCassa.Oid), True)
            Dim _GLRows As GLRows
            For Each _GLRows In _GLRowCollection
                GLFunctions.ReconfigurePCI(_trans, _GLCassa.CustomersFrom, _GLRows.Customer, _GLRows.PartnerType, _GLRows.ConnectInfo)
            Next
        Next
    End Sub

#Region "Import from PCIGroup "
    ''' <summary>
    ''' Builds a popup listing the partner groups that can be paid or collected through this cassa.
    ''' </summary>
    Private Sub aImportPCIGroupCassa_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aImportPCIGroupCassa.CustomizePopupWindowParams
        Dim _newObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _ObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim CSPCI As CollectionSource
        Dim _GLCassa As GLCassa = TryCast(View.SelectedObjects(0), GLCassa)
        ' The list uses a new object space. Selected groups are reloaded into the view's space in
        ' aImportPCIGroupCassa_Execute.
        CSPCI = New CollectionSource(_newObjectSpace, GetType(PCIGroup))
        Dim _PCIGroup As PCIGroup = Nothing
        If _GLCassa IsNot Nothing Then
            ' Keyed criteria are combined with AND. BeginUpdateCriteria and EndUpdateCriteria
            ' apply the four entries in one update.
            CSPCI.Criteria.Clear()
            CSPCI.BeginUpdateCriteria()
            ' Only groups whose account currency matches the cassa currency, with the partner type
            ' chosen on the entry and the same partner source, are listed.
            CSPCI.Criteria("1") = CriteriaOperator.Parse("CurrencyName_Account.ShortName=?", _
                            _GLCassa.LiquidAssets_Cassa.CurrencyName.ShortName)
            CSPCI.Criteria("2") = CriteriaOperator.Parse("PartnerType=?", _
                            _GLCassa.row_PartnerType)
            CSPCI.Criteria("3") = CriteriaOperator.Parse("CustomersFrom.Oid=?", _
                            _GLCassa.CustomersFrom.Oid)
            ' Only groups with an open balance in the cassa's currency are listed: HUF balance for
            ' HUF cassas, DEV balance otherwise.
            If _GLCassa.LiquidAssets_Cassa.CurrencyName.ShortName = "HUF" Then
                CSPCI.Criteria("4") = CriteriaOperator.Parse("BallanceHUF>0")
            Else
                CSPCI.Criteria("4") = CriteriaOperator.Parse("BallanceDEV>0")
            End If
            CSPCI.EndUpdateCriteria()
            ' The list view is created in the popup's own collection source, so the filter does
            ' not affect other views.
            e.View = Application.CreateListView("PCIGroup_ListView_Find", CSPCI, True)
        End If

    End Sub

    ''' <summary>
    ''' Creates one ledger row per selected partner group for its full open balance, commits it and
    ''' recalculates that partner's data.
    ''' </summary>
    Private Sub aImportPCIGroupCassa_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aImportPCIGroupCassa.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _PCIGroup As PCIGroup
        Dim pPCIG As PCIGroup
        Dim _GLCassa As GLCassa = TryCast(View.SelectedObjects(0), GLCassa) ' Az ülő bizonylat a Vevőkövetelés
        ' The same selected document as a GLHeader reference, used for the header row_ arguments
        ' of AddGLRows.
        Dim _gla As GLHeader = _GLCassa
        If _GLCassa Is Nothing Then Exit Sub
        For Each _PCIGroup In e.PopupWindow.View.SelectedObjects
            pPCIG = _ObjectSpace.GetObject(Of PCIGroup)(_PCIGroup)
            Dim _GLRows As GLRows = _ObjectSpace.CreateObject(Of GLRows)()
            Dim newguid As Guid = Guid.NewGuid
            Dim tct = eCashType.ePartner
            Dim _cha, _chaP As ChartOfAccounts
            Dim tv As eTransactionType
            ' Receivables are cash coming in: cash account debited, customer out-mode account
            ' credited. Payables are cash going out: customer in-mode account debited, cash
            ' credited.
            If pPCIG.PartnerType = ePartnerType.eReceivables Then
                _cha = _GLCassa.LiquidAssets_Cassa.GetChartOfAccounts(_GLCassa.DateExecution.Year, 0)
                _chaP = pPCIG.Customers.CustomersGLParameters.GetChartOfAccounts(_GLCassa.DateExecution.Year, eVATMode.eOut)
                tv = eTransactionType.ePartnerCredit
            Else 'Szállítói tartozás esetén
                ' For payables the customer account is picked by the year of the group's account
                ' date, not the cassa's execution date.
                _cha = pPCIG.Customers.CustomersGLParameters.GetChartOfAccounts(pPCIG.DateExecution_Account.Year, eVATMode.eIn)
                _chaP = _GLCassa.LiquidAssets_Cassa.GetChartOfAccounts(_GLCassa.DateExecution.Year, 0)
                tv = eTransactionType.ePartnerDebit
            End If
            ' The full open balance goes to the credit and in fields for receivables, and to the
            ' debit and out fields for payables.
            Select Case pPCIG.PartnerType
                Case ePartnerType.eReceivables
                    _GLRows.CreditAmountHUF = pPCIG.BallanceHUF
                    _GLRows.CreditAmountDEV = pPCIG.BallanceDEV
                    _GLRows.DebitAmountHUF = 0
                    _GLRows.DebitAmountDEV = 0
                    _GLRows.InAmountHUF = pPCIG.BallanceHUF
                    _GLRows.InAmountDEV = pPCIG.BallanceDEV
                Case ePartnerType.ePayabels
                    _GLRows.DebitAmountHUF = pPCIG.BallanceHUF
                    _GLRows.DebitAmountDEV = pPCIG.BallanceDEV
                    _GLRows.CreditAmountDEV = 0
                    _GLRows.CreditAmountDEV = 0
                    _GLRows.OutAmountHUF = pPCIG.BallanceHUF
                    _GLRows.OutAmountDEV = pPCIG.BallanceDEV

            End Select
            _GLRows.PartnerType = pPCIG.PartnerType
            ' Each imported row gets its own new GUID, so it can be edited or removed by itself.
            _GLRows.AddGLRows(_gla, _cha, _chaP, pPCIG.BallanceDEV, pPCIG.BallanceHUF, _GLCassa.LiquidAssets_Cassa, pPCIG.Customers, _gla.row_DateVAT, _gla.row_VAT, _gla.row_NoteRows, _gla.row_UniqueObjects, _gla.row_Controlling, _gla.row_JobNumberObjects, _gla.row_CostPlace, _gla.row_CostHolder, pPCIG.ConnectInfo, eGLRowsTypeVAT.eNettoRow, newguid, tv, tct, pPCIG.PartnerType)
            _GLCassa.GetBallanceDEV(_GLCassa.row_LiquidAssets, _GLCassa.DateExecution)
            _GLCassa.GetBallanceHUF(_GLCassa.row_LiquidAssets, _GLCassa.DateExecution)
            ' Committing per group lets ReconfigurePCI, which uses its own UnitOfWork, see the new
            ' row.
            _ObjectSpace.CommitChanges()

            ' A new UnitOfWork is made for each group's partner recalculation.
            Dim _trans = New UnitOfWork(_ObjectSpace.Session.DataLayer)
            GLFunctions.ReconfigurePCI(_trans, _GLCassa.CustomersFrom, _GLRows.Customer, _GLRows.PartnerType, _GLRows.ConnectInfo)

        Next
    End Sub
#End Region
#Region "Aktuális árfolyam bekérése"
    ''' <summary>
    ''' Fills the entry's exchange rate with the cassa's rate for the execution date. The rate type
    ''' follows the direction: inflow uses the credit type, outflow the debit type, and any other
    ''' direction eNotSet.
    ''' </summary>
    Private Sub aGetCurrencyRateCassa_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGetCurrencyRateCassa.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _GLCassa As GLCassa = TryCast(View.SelectedObjects(0), GLCassa)
        If _GLCassa IsNot Nothing Then
            Dim _TransactionType As eTransactionType
            ' The cash direction decides which transaction type is passed to the rate lookup.
            If _GLCassa.CashMoveType = eCashMoveType.eIn Then
                _TransactionType = eTransactionType.eNormalCredit
            ElseIf _GLCassa.CashMoveType = eCashMoveType.eOut Then
                _TransactionType = eTransactionType.eNormalDebit
            Else
                _TransactionType = eTransactionType.eNotSet
            End If
            ' The cassa supplies both the lookup method and the cassa argument.
            _GLCassa.row_CurrencyRate = _GLCassa.LiquidAssets_Cassa.GetCurrencyRateDate(_ObjectSpace, _TransactionType, _GLCassa.LiquidAssets_Cassa, _GLCassa.DateExecution)
        End If

    End Sub

#End Region
#Region "Árfolyamátlag számítás"

    ''' <summary>
    ''' Recomputes HUF values of a foreign-currency cassa's finalized rows from the start of _Year
    ''' onward. Inflows are valued at the MNB rate valid on their date, and outflows at the running
    ''' average of the HUF and DEV balance.
    ''' </summary>
    Private Sub GenerateCurrencyRateAverageStart(ByVal _uow As UnitOfWork, ByVal _Year As Int64, ByVal _GLCassa As GLCassa)

        ' Only finalized documents of this cassa are included, so editable documents do not change
        ' the averages.
        Dim _GLRowsColOrd As New XPCollection(Of GLRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, _
                                                         _uow, CriteriaOperator.Parse("LiquidAssets.Oid=? and GLHeader.IsEditable=False and GetDate(GLHeader.DateExecution)>=?", _GLCassa.LiquidAssets_Cassa.Oid, New Date(CInt(_Year), 1, 1)))
        Dim _GLR, _GLRT As GLRows
        Dim _oldamountdev As Double = 0
        Dim _oldamounthuf As Double = 0
        ' The year's opening balance comes from LiquidAssetsRate. Without one, nothing is
        ' recomputed.
        Dim _Ref As LiquidAssetsRate = _uow.FindObject(Of LiquidAssetsRate)(CriteriaOperator.Parse("LiquidAssets.oid=? and GetYear(DateExecution)=?", _GLCassa.LiquidAssets_Cassa.Oid, _Year))
        If _Ref IsNot Nothing Then
            _oldamountdev = _Ref.AmountDEV
            _oldamounthuf = _Ref.AmountHUF
        Else
            Exit Sub
        End If
        ' Same-day rows are ordered with larger inflows first, so the order is fixed within a day.
        _GLRowsColOrd.Sorting.Add(New SortProperty("GetDate(GLHeader.DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
        _GLRowsColOrd.Sorting.Add(New SortProperty("InAmountDEV", DevExpress.Xpo.DB.SortingDirection.Descending))

        ' First pass: inflows only.
        RaiseEvent InitWork(1, 1, _GLRowsColOrd.Count)
        For Each _GLR In _GLRowsColOrd
            RaiseEvent DoWork()
            ' An inflow takes the newest MNB rate dated on or before its execution date: HUF =
            ' round(RateAverage * DEV, 2). With no such rate, the inflow keeps its HUF amount.
            If _GLR.InAmountDEV > 0 Then
                ' The empty sort array is replaced by the descending DateValid sort on the next
                ' line, so the first matching rate is the newest one.
                Dim _CurrencyColmnbnoneofmonth As New XPCollection(Of CurrencyRate)(_uow, CriteriaOperator.Parse("CurrencyName.ShortName=? and IsMNB=True and GetDate(DateValid)<=?", _GLCassa.LiquidAssets_Cassa.CurrencyName.ShortName, _GLR.GLHeader.DateExecution.Date), New SortProperty() {})
                _CurrencyColmnbnoneofmonth.Sorting.Add(New SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))
                If _CurrencyColmnbnoneofmonth.Count > 0 Then

                    Dim _CR As CurrencyRate
                    For Each _CR In _CurrencyColmnbnoneofmonth
                        ' The newest rate valid on or before the row's execution date is used.
                        If Date.Compare(_CR.DateValid.Date, _GLR.GLHeader.DateExecution.Date) <= 0 Then

                            ' AmountHUF is kept equal to the inflow's HUF value.
                            _GLR.InAmountHUF = Math.Round((_CR.RateAverage * _GLR.InAmountDEV), 2, MidpointRounding.AwayFromZero)
                            _GLR.AmountHUF = _GLR.InAmountHUF
                            Exit For
                        End If
                    Next

                End If
            End If
        Next

        RaiseEvent FinalWork()
        ' The inflow values are committed before the second query reads them back for the average.
        _uow.CommitChanges()

        ' Second pass: the same rows by date. Outflows take the average rate of the running
        ' balance; inflows add to that balance.
        _GLRowsColOrd = New XPCollection(Of GLRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, _
                                                         _uow, CriteriaOperator.Parse("LiquidAssets.Oid=? and GLHeader.IsEditable=False and GetDate(GLHeader.DateExecution)>=?", _GLCassa.LiquidAssets_Cassa.Oid, New Date(CInt(_Year), 1, 1)))

        _GLRowsColOrd.Sorting.Add(New SortProperty("GLHeader.DateExecution", DevExpress.Xpo.DB.SortingDirection.Ascending))
        ' Progress restarts for the second pass.
        RaiseEvent InitWork(1, 1, _GLRowsColOrd.Count)
        For Each _GLR In _GLRowsColOrd
            RaiseEvent DoWork()
            ' Rows with a positive DEV outflow are revalued. Every other row is counted as an
            ' inflow and added to the balance.
            If _GLR.OutAmountDEV > 0 Then
                ' With no DEV left in the running balance there is nothing to average. The outflow
                ' then takes the MNB rate valid on its own day; with no such rate the row keeps its
                ' HUF amount.
                If _oldamountdev <> 0 Then
                    ' Average-rate outflow. Example: balance 1000 DEV worth 400000 HUF, outflow
                    ' 100 DEV gives 100 * 400 = 40000 HUF, and the balance becomes 900 DEV and
                    ' 360000 HUF.
                    _GLR.OutAmountHUF = Math.Round((_GLR.OutAmountDEV * (_oldamounthuf / _oldamountdev)), 2, MidpointRounding.AwayFromZero)
                    _GLR.AmountHUF = _GLR.OutAmountHUF


                    _GLR.Save()
                    _uow.CommitChanges()
                    ' Partner rows are recalculated right away, so partner balances use the new
                    ' HUF value.
                    If Not _GLR.PartnerType = ePartnerType.eNotSet Then
                        GLFunctions.ReconfigurePCI(_uow, _GLR.GLHeader.CustomersFrom, _GLR.Customer, _GLR.PartnerType, _GLR.ConnectInfo)
                        _uow.CommitChanges()
                    End If
                Else
                    'Ha nincs rögzített költség jelenleg
                    Dim _CurrencyColmnbnoneofmonth As New XPCollection(Of CurrencyRate)(_uow, CriteriaOperator.Parse("CurrencyName.ShortName=? and IsMNB=True and GetDate(DateValid)<=?", _GLCassa.LiquidAssets_Cassa.CurrencyName.ShortName, _GLR.GLHeader.DateExecution.Date), New SortProperty() {})
                    ' The newest MNB rate on or before the row's date is used, as in the first
                    ' pass.
                    _CurrencyColmnbnoneofmonth.Sorting.Add(New SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))
                    If _CurrencyColmnbnoneofmonth.Count > 0 Then

                        Dim _CR As CurrencyRate
                        For Each _CR In _CurrencyColmnbnoneofmonth
                            If Date.Compare(_CR.DateValid.Date, _GLR.GLHeader.DateExecution.Date) <= 0 Then
                                _GLR.OutAmountHUF = Math.Round((_CR.RateAverage * _GLR.OutAmountDEV), 2, MidpointRounding.AwayFromZero)
                                _GLR.AmountHUF = _GLR.OutAmountHUF
                                _GLR.Save()
                                _uow.CommitChanges()
                                If Not _GLR.PartnerType = ePartnerType.eNotSet Then
                                    GLFunctions.ReconfigurePCI(_uow, _GLR.GLHeader.CustomersFrom, _GLR.Customer, _GLR.PartnerType, _GLR.ConnectInfo)
                                    _uow.CommitChanges()
                                End If


                                Exit For
                            End If
                        Next

                    End If
                End If
                ' The outflow leaves the running balance at its newly set HUF value.
                _oldamountdev -= Math.Round(_GLR.OutAmountDEV, 2, MidpointRounding.AwayFromZero)
                _oldamounthuf -= Math.Round(_GLR.OutAmountHUF, 2, MidpointRounding.AwayFromZero)
                ' The balance is clamped at zero, so a later outflow never divides by a negative
                ' amount and never uses a negative average.
                If _oldamountdev < 0 Then _oldamountdev = 0
                If _oldamounthuf < 0 Then _oldamounthuf = 0

            Else
                ' Inflows raise the running balance at their committed HUF values from the first
                ' pass.
                _oldamountdev += Math.Round(_GLR.InAmountDEV, 2, MidpointRounding.AwayFromZero)
                _oldamounthuf += Math.Round(_GLR.InAmountHUF, 2, MidpointRounding.AwayFromZero)

            End If

        Next

        ' Commits any remaining changes, then signals the end of progress.
        _uow.CommitChanges()
        RaiseEvent FinalWork()

    End Sub
#End Region

    ''' <summary>
    ''' Meghiyja a GLCassa-k amiknek  nincs bizonylatszáma és szerkeszthető = Hamis
    ''' Feltölti bizonylatszámmal
    ''' </summary>
    Private Sub aGLCassaGenerateDocumentNumber_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLCassaGenerateDocumentNumber.Execute
        ' Numbers every finalized document that has no document number, across all cassas, in
        ' ascending execution-date order.
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The criteria treats both an empty string and NULL as "no number".
        Dim _GLCassaColl As New XPCollection(Of GLCassa)(_ObjectSpace.Session, _
                                                         CriteriaOperator.Parse("IsEditable=False AND (DocumentNumber='' OR  isnull(DocumentNumber)=true)"),
                                                         New SortProperty() {})
        If _GLCassaColl.Count > 0 Then
            ' Sorting by date hands out numbers in date order within each generator and year.
            _GLCassaColl.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Ascending))
            RaiseEvent InitWork(1, 1, _GLCassaColl.Count)
            Dim _GLCassa As GLCassa
            Dim _year As String
            For Each _GLCassa In _GLCassaColl
                _year = _GLCassa.DateExecution.Year.ToString
                RaiseEvent DoWork()
                ' The inflow or outflow generator of each document's own cassa is used, with the
                ' document's year.
                If _GLCassa.CashMoveType = eCashMoveType.eIn Then
                    _GLCassa.DocumentNumber = _GLCassa.LiquidAssets_Cassa.NumberGeneratorIn.GetNewNumber(_GLCassa.LiquidAssets_Cassa.NumberGeneratorIn, _year, "")
                Else
                    _GLCassa.DocumentNumber = _GLCassa.LiquidAssets_Cassa.NumberGeneratorOut.GetNewNumber(_GLCassa.LiquidAssets_Cassa.NumberGeneratorOut, _year, "")
                End If
            Next
            ' All numbers are committed together after the loop.
            _ObjectSpace.CommitChanges()
            RaiseEvent FinalWork()
        End If
    End Sub

End Class
