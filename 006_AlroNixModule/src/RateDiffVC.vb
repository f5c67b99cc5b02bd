' Drives the rate-difference list view: it switches its own actions and some standard ones on or
' off when that list is shown, caches the selected rows on every selection change, and posts a
' rate-difference ledger document from that cache. Posting runs in two steps: the popup first
' builds a RateDiffPopUp in its own object space dated now, then Execute reads that object, checks
' that the cached rows share one CustomersFrom, creates one GLMixed header and one GLRows per row
' in the list's object space, and commits once. The other actions take the first selected row and
' pass its company, partner and ConnectInfo to helper viewers, or open the ledger header behind
' it.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions

Public Class RateDiffVC
    Inherits ViewController

    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event InitWork As InitWorkEventHandler

    Public Delegate Sub DoWorkEventHandler()
    Public Event DoWork As DoWorkEventHandler

    Public Delegate Sub FinalWorkEventHandler()
    Public Event FinalWork As FinalWorkEventHandler

    ''' <summary>
    ''' When True, selection changes leave the cached selection untouched.
    ''' </summary>
    Protected noselect As Boolean = False
    ''' <summary>
    ''' RateDiffView rows cached by view_SelectionChanged; aCreateRateDiffView_Execute posts from
    ''' this cache, not from View.SelectedObjects.
    ''' </summary>
    Protected selection As New ArrayList

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' All five actions are switched off first so they stay hidden on every view except the
        ' rate-difference list.
        Frame.GetController(Of RateDiffVC).aCreateRateDiffView.Active("") = False
        Frame.GetController(Of RateDiffVC).aViewPDCI_RateDiff.Active("") = False
        Frame.GetController(Of RateDiffVC).aOpenObject_RateDiff.Active("") = False
        Frame.GetController(Of RateDiffVC).aViewAttachments_RateDiff.Active("") = False
        Frame.GetController(Of RateDiffVC).aViewRegistry_RateDiff.Active("") = False

        ' Perform various tasks depending on the target View.
        If View.Id = "RateDiffView_ListView" Then
            ' This subscription is removed in OnDeactivated under the same View.Id check, so each
            ' activation is paired with one removal.
            AddHandler View.SelectionChanged, AddressOf view_SelectionChanged
            Frame.GetController(Of RateDiffVC).aCreateRateDiffView.Active("") = True
            Frame.GetController(Of RateDiffVC).aViewPDCI_RateDiff.Active("") = True
            Frame.GetController(Of RateDiffVC).aOpenObject_RateDiff.Active("") = True
            Frame.GetController(Of RateDiffVC).aViewAttachments_RateDiff.Active("") = True
            Frame.GetController(Of RateDiffVC).aViewRegistry_RateDiff.Active("") = True
            ' The standard new, delete, clone and process-current-object controllers are disabled
            ' while the list is shown; OnDeactivated turns the same four back on.
            Frame.GetController(Of NewObjectViewController).Active("") = False '47481 Árfolyam lista rendezések szőrések és menőelemek tiltása
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False '47481 Árfolyam lista rendezések szőrések és menőelemek tiltása
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active("") = False '47481 Árfolyam lista rendezések szőrések és menőelemek tiltása
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = False '47481 Árfolyam lista rendezések szőrések és menőelemek tiltása

        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        If View.Id = "RateDiffView_ListView" Then
            RemoveHandler View.SelectionChanged, AddressOf view_SelectionChanged
            Frame.GetController(Of RateDiffVC).aCreateRateDiffView.Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = True '47481 Árfolyam lista rendezések szőrések és menőelemek tiltása
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True '47481 Árfolyam lista rendezések szőrések és menőelemek tiltása
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active("") = True '47481 Árfolyam lista rendezések szőrések és menőelemek tiltása
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = True '47481 Árfolyam lista rendezések szőrések és menőelemek tiltása

        End If
    End Sub

    Private Sub view_SelectionChanged(sender As Object, e As EventArgs)
        If View Is Nothing Then
            Return
        End If
        ' Like with a trailing * also matches any Id that starts with the list Id; the cache is
        ' rebuilt from scratch so it mirrors the current selection.
        If View.Id Like "RateDiffView_ListView*" And Not noselect Then
            Dim PDCI As RateDiffView
            selection.Clear()
            ' The loop variable is typed RateDiffView, so each selected object is cast at run
            ' time; an object of another type would raise an InvalidCastException.
            For Each PDCI In View.SelectedObjects
                selection.Add(PDCI)
            Next

        End If

    End Sub

    Private Sub aCreateRateDiffView_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateRateDiffView.CustomizePopupWindowParams
        ' The popup has its own object space, so the RateDiffPopUp is never committed with the
        ' ledger data; Execute only reads its date and description.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ob As RateDiffPopUp = os.CreateObject(Of RateDiffPopUp)()
        ob.DateExecution = Now()
        Dim dv As DetailView = Application.CreateDetailView(os, "RateDiffPopUp_DetailView", False, ob)
        e.View = dv
    End Sub

    Private Sub aCreateRateDiffView_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCreateRateDiffView.Execute
        Dim tmpXPOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim tmpPOP As RateDiffPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), RateDiffPopUp)
        Dim tmpRateDiffView As RateDiffView
        Dim tmpGLMixed As GLMixed = Nothing
        Dim tmpGLR_H As GLRows = Nothing
        Dim tmpGLRows As GLRows = Nothing
        Dim tmpChartOfAccounts_TWin As ChartOfAccounts = Nothing
        Dim tmpChartOfAccounts_TLoss As ChartOfAccounts = Nothing
        Dim tmpChartOfAccounts_D As ChartOfAccounts = Nothing
        Dim tmpChartOfAccounts_C As ChartOfAccounts = Nothing
        Dim tmpControlling_TWin As Controlling = Nothing
        Dim tmpControlling_TLoss As Controlling = Nothing
        Dim tmpControlling As Controlling = Nothing
        Dim tmpGLMixedNG As GLMixedNG
        Dim tmpGLHParam As GLHeader_RateDiffParameter
        Dim tmpCF As CustomersFrom = Nothing
        Dim DoneState As Long = 0
        Dim SumInAmountHUF As Double = 0
        Dim SumOutAmountHUF As Double = 0

        ' The criterion 1=1 matches any record, so the first GLHeader_RateDiffParameter found
        ' supplies the win and loss accounts; without one the action returns without posting.
        tmpGLHParam = tmpXPOS.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1"))
        If tmpGLHParam Is Nothing Then Return
        ' The win and loss accounts are chosen by the year of the date entered in the popup.
        tmpChartOfAccounts_TWin = tmpGLHParam.GetChartOfAccounts(tmpPOP.DateExecution.Year, eWinLoss.eRateDiffWin)
        tmpChartOfAccounts_TLoss = tmpGLHParam.GetChartOfAccounts(tmpPOP.DateExecution.Year, eWinLoss.eRateDiffLoss)
        tmpControlling_TWin = tmpGLHParam.Controlling_RateDiff_Win
        tmpControlling_TLoss = tmpGLHParam.Controlling_RateDiff_Loss
        ' With an empty cache nothing is created, committed or refreshed.
        If selection.Count > 0 Then

            For Each tmpRateDiffView In selection
                ' DoneState records that the first row's CustomersFrom has been captured; every
                ' row is then compared to it by Oid, and a mismatch throws before any ledger
                ' object is created.
                If DoneState = 0 Then
                    tmpCF = tmpRateDiffView.CustomersFrom
                    DoneState = 1
                End If

                If tmpRateDiffView.CustomersFrom.Oid <> tmpCF.Oid Then
                    Throw New Exception("*Csak azonos saját cégű sorok jelölhető ki egyszerre !")
                End If
            Next

            tmpGLMixed = tmpXPOS.CreateObject(Of GLMixed)()
            tmpGLMixed.CustomersFrom = tmpCF
            ' Passing True lets FindObject also see uncommitted objects; a new document number is
            ' drawn only when a GLMixedNG exists for the company and the header still has no
            ' number.
            tmpGLMixedNG = tmpXPOS.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom=?", tmpGLMixed.CustomersFrom), True)
            '47501 Az árfolyamkülönbség könyvelésének beállítását szüntessük meg
            If Not tmpGLMixedNG Is Nothing Then
                If tmpGLMixed.DocumentNumber = "" Then '52494
                    tmpGLMixed.DocumentNumber = tmpGLMixedNG.NumberGenerator.GetNewNumber(tmpGLMixedNG.NumberGenerator_RateDiff, "", "")
                End If
            End If
            tmpGLMixed.DateExecution = tmpPOP.DateExecution
            tmpGLMixed.DateCreated = tmpPOP.DateExecution
            tmpGLMixed.NoteHeader = tmpPOP.Description
            ' The header is always booked in HUF at rate 1, with the currency found by its
            ' ShortName.
            tmpGLMixed.CurrencyRate = 1
            tmpGLMixed.GLDocumentType = eGLDocumentType.eGLRateDiff
            tmpGLMixed.IsEditable = False
            tmpGLMixed.IsStorno = False
            tmpGLMixed.CurrencyName = tmpXPOS.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))

            For Each tmpRateDiffView In selection
                ' Both sums are reset per row, so only the branch that matches the row's state
                ' fills In or Out.
                SumInAmountHUF = 0
                SumOutAmountHUF = 0

                ' Payables use OutAmountHUF_Diff and receivables use InAmountHUF_Diff. Example: a
                ' payable with state 1 gets the partner's eIn account as C, the win account as D
                ' and the win Controlling, and SumInAmountHUF = |OutAmountHUF_Diff|; a receivable
                ' with state -1 gets the loss account as C, the partner's eOut account as D, and
                ' SumOutAmountHUF = |InAmountHUF_Diff|.
                Select Case tmpRateDiffView.PartnerType
                    Case ePartnerType.ePayabels
                        If tmpRateDiffView.RateDiffState = 1 Then
                            tmpChartOfAccounts_C = tmpRateDiffView.Customers.CustomersGLParameters.GetChartOfAccounts(tmpGLMixed.DateExecution.Year, eVATMode.eIn)
                            tmpChartOfAccounts_D = tmpChartOfAccounts_TWin
                            tmpControlling = tmpControlling_TWin
                            SumInAmountHUF = Math.Abs(tmpRateDiffView.OutAmountHUF_Diff)
                        End If
                        If tmpRateDiffView.RateDiffState = -1 Then
                            tmpChartOfAccounts_C = tmpChartOfAccounts_TLoss
                            tmpChartOfAccounts_D = tmpRateDiffView.Customers.CustomersGLParameters.GetChartOfAccounts(tmpGLMixed.DateExecution.Year, eVATMode.eIn)
                            tmpControlling = tmpControlling_TLoss
                            SumOutAmountHUF = Math.Abs(tmpRateDiffView.OutAmountHUF_Diff)
                        End If

                    Case ePartnerType.eReceivables
                        If tmpRateDiffView.RateDiffState = -1 Then
                            tmpChartOfAccounts_C = tmpChartOfAccounts_TLoss
                            tmpChartOfAccounts_D = tmpRateDiffView.Customers.CustomersGLParameters.GetChartOfAccounts(tmpGLMixed.DateExecution.Year, eVATMode.eOut)
                            tmpControlling = tmpControlling_TLoss
                            SumOutAmountHUF = Math.Abs(tmpRateDiffView.InAmountHUF_Diff)
                        End If
                        If tmpRateDiffView.RateDiffState = 1 Then
                            tmpChartOfAccounts_C = tmpRateDiffView.Customers.CustomersGLParameters.GetChartOfAccounts(tmpGLMixed.DateExecution.Year, eVATMode.eOut)
                            tmpChartOfAccounts_D = tmpChartOfAccounts_TWin
                            tmpControlling = tmpControlling_TWin
                            SumInAmountHUF = Math.Abs(tmpRateDiffView.InAmountHUF_Diff)
                        End If

                End Select


                ' The view row's Oid identifies an existing GLRows; it and the new row are then
                ' linked in both directions through GLRowsRateDiff.
                tmpGLR_H = tmpXPOS.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", tmpRateDiffView.Oid))
                tmpGLRows = tmpXPOS.CreateObject(Of GLRows)()
                tmpGLR_H.GLRowsRateDiff = tmpGLRows
                tmpGLRows.GLRowsRateDiff = tmpGLR_H
                tmpGLRows.GLHeader = tmpGLMixed
                tmpGLRows.InAmountHUF = SumInAmountHUF
                tmpGLRows.OutAmountHUF = SumOutAmountHUF

                ' The posted amount is |InAmountHUF_Diff - OutAmountHUF_Diff|; with 0 and -1500
                ' that gives 1500, which for a payable with state 1 equals SumInAmountHUF. Each
                ' row gets a fresh Guid.
                tmpGLRows.AddGLRows(tmpGLMixed, tmpChartOfAccounts_C, tmpChartOfAccounts_D, 0, Math.Abs(tmpRateDiffView.InAmountHUF_Diff - tmpRateDiffView.OutAmountHUF_Diff), Nothing, tmpRateDiffView.Customers, Nothing, Nothing, "", Nothing, tmpControlling, Nothing, Nothing, Nothing, tmpRateDiffView.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, eTransactionType.eNotSet, eCashType.ePartner, tmpRateDiffView.PartnerType)

            Next

            ' One commit after the loop saves the header and all rows together; if any row throws
            ' earlier, nothing from this run is committed.
            tmpXPOS.CommitChanges()

            ' Refreshing reloads the list so it shows the state after posting.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
        End If

    End Sub

    Private Sub SimpleAction1_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewPDCI_RateDiff.Execute
        ' The detail viewer gets a fresh object space and only the first selected row is used.
        Dim PDCIOS As XPObjectSpace = Application.CreateObjectSpace()
        Dim tmpXPOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _RateDiffView As RateDiffView

        _RateDiffView = TryCast(View.SelectedObjects(0), RateDiffView)
        ViewPDCI.ViewPDCIDetail(PDCIOS, Application, e, _RateDiffView.CustomersFrom, _RateDiffView.Customers, _RateDiffView.PartnerType, _RateDiffView.ConnectInfo)

    End Sub

    Private Sub aOpenObject_RateDiff_Execute_1(sender As Object, e As SimpleActionExecuteEventArgs) Handles aOpenObject_RateDiff.Execute
        Dim tmpXPOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim tmpOS As XPObjectSpace = Application.CreateObjectSpace()
        Dim tmpRateDiffView As RateDiffView
        Dim tmpGLRows As GLRows
        Dim tmpGLC_H As GLCassa
        Dim tmpGLB_H As GLBank
        Dim tmpGLC_H_1 As GLCompensation
        Dim tmpDetailView As DetailView

        tmpRateDiffView = TryCast(View.SelectedObjects(0), RateDiffView)

        ' The view row's Oid locates its GLRows; the header is then tried as GLCassa, GLBank and
        ' GLCompensation in that order, and the first match is opened.
        tmpGLRows = tmpXPOS.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", tmpRateDiffView.Oid), True)
        tmpGLC_H = tmpXPOS.FindObject(Of GLCassa)(CriteriaOperator.Parse("Oid=?", tmpGLRows.GLHeader.Oid), True)
        If Not tmpGLC_H Is Nothing Then
            ' GetObject brings the header into tmpOS, so the detail view works in its own object
            ' space, apart from the list; if no header type matches, no view is set and nothing
            ' opens.
            tmpDetailView = Application.CreateDetailView(tmpOS, tmpOS.GetObject(Of GLCassa)(tmpGLC_H), True)
            e.ShowViewParameters.CreatedView = tmpDetailView
        Else
            tmpGLB_H = tmpXPOS.FindObject(Of GLBank)(CriteriaOperator.Parse("Oid=?", tmpGLRows.GLHeader.Oid), True)

            If Not tmpGLB_H Is Nothing Then
                tmpDetailView = Application.CreateDetailView(tmpOS, tmpOS.GetObject(Of GLBank)(tmpGLB_H), True)
                e.ShowViewParameters.CreatedView = tmpDetailView
            Else
                tmpGLC_H_1 = tmpXPOS.FindObject(Of GLCompensation)(CriteriaOperator.Parse("Oid=?", tmpGLRows.GLHeader.Oid), True)
                If Not tmpGLC_H_1 Is Nothing Then
                    tmpDetailView = Application.CreateDetailView(tmpOS, tmpOS.GetObject(Of GLCompensation)(tmpGLC_H_1), True)
                    e.ShowViewParameters.CreatedView = tmpDetailView
                End If

            End If


        End If

    End Sub

    Private Sub aViewRegistry_RateDiff_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewRegistry_RateDiff.Execute
        Dim tmpRateDiffView As RateDiffView
        tmpRateDiffView = TryCast(View.SelectedObjects(0), RateDiffView)
        Dim tmpCF As CustomersFrom
        Dim tmpC As Customers
        Dim tmpConnectInfo As String
        tmpCF = tmpRateDiffView.CustomersFrom
        tmpC = tmpRateDiffView.Customers
        tmpConnectInfo = tmpRateDiffView.ConnectInfo
        ' The registry is shown in the list's own object space, filtered by the company, partner
        ' and ConnectInfo of the first selected row.
        ViewRegistry.ViewRegistry(View.ObjectSpace, Application, e, tmpCF, tmpC, tmpConnectInfo)

    End Sub

    Private Sub aViewAttachments_RateDiff_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewAttachments_RateDiff.Execute
        Dim tmpRateDiffView As RateDiffView
        tmpRateDiffView = TryCast(View.SelectedObjects(0), RateDiffView)
        Dim tmpCF As CustomersFrom
        Dim tmpC As Customers
        Dim tmpConnectInfo As String
        tmpCF = tmpRateDiffView.CustomersFrom
        tmpC = tmpRateDiffView.Customers
        tmpConnectInfo = tmpRateDiffView.ConnectInfo
        ' Unlike the registry, attachments receive the Frame rather than Application, with an
        ' empty string and Nothing for the last two arguments.
        ViewAttachments.ViewAttachments(View.ObjectSpace, Frame, tmpCF, tmpC, tmpConnectInfo, "", Nothing)
    End Sub

End Class
