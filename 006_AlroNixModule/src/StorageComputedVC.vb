' Shows and maintains summarized stock rows (StorageComputed) for an XAF application. On the
' lookup list view it switches off the new, delete and modify controllers, and it switches them
' back on when the view deactivates. Actions open a StorageMoveInfo detail view for the selected
' product, recalculate prices, bulk-set PricingMinimum through a popup and recompute QTT_FIFO from
' finalized stock-in rows. The long loops report progress by raising InitWork, then DoWork once
' per row, then FinalWork. The price and FIFO loops commit the view's own object space, while the
' move-info and popup actions work in newly created object spaces.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports AlroNix.Module.BaseClass

Public Class StorageComputedVC
    Inherits ViewController

    ' Az összegzett raktár mozgás információjának a megjelenítése
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' Registers the actions that InitializeComponent placed in components, so it must run
        ' after that call.
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' The pattern has no wildcard characters, so Like only matches this exact view Id.
        If View.Id Like "StorageComputed_LookupListView" Then
            ' Active is keyed by a reason string; OnDeactivated sets the same "" key back to True,
            ' which is what re-enables these controllers.
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id Like "StorageComputed_LookupListView" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
        End If

        ' Activation sets nothing for these views, so this only resets the "" key to True for
        ' whatever value was left under it.
        If View.Id Like "Storage*Header_*" Then
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
        End If

        If View.Id Like "Products*" Then
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

    End Sub

    Private Sub aViewStorageMoveInfo_StorageComputed_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewStorageMoveInfo_StorageComputed.Execute

        ' A separate object space keeps the new StorageMoveInfo out of the list's object space;
        ' GetObject reloads Products into that space because objects cannot be shared across
        ' spaces.
        Dim _Session As XPObjectSpace = Application.CreateObjectSpace
        ' Needs at least one selected object; if the first one is not a StorageComputed, TryCast
        ' yields Nothing and no view opens.
        Dim _CurrentObject As StorageComputed = TryCast(View.SelectedObjects(0), StorageComputed)
        If _CurrentObject IsNot Nothing Then

            Dim _newObject As StorageMoveInfo = _Session.CreateObject(Of StorageMoveInfo)()
            _newObject.Products = _Session.GetObject(Of Products)(_CurrentObject.Products)

            ' The detail view is bound to the new object space that holds the unsaved
            ' StorageMoveInfo.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_Session, "StorageMoveInfo_DetailView", False, _newObject)
        End If

    End Sub

    Private Sub aViewStorageMoveInfo_StorageOutCirculation_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewStorageMoveInfo_StorageOutCirculation.Execute

        Dim _Session As XPObjectSpace = Application.CreateObjectSpace
        ' Same flow as the StorageComputed action, but it reads Products from a selected
        ' StorageOutCirculation row.
        Dim _CurrentObject As StorageOutCirculation = TryCast(View.SelectedObjects(0), StorageOutCirculation)
        If _CurrentObject IsNot Nothing Then

            Dim _newObject As StorageMoveInfo = _Session.CreateObject(Of StorageMoveInfo)()
            _newObject.Products = _Session.GetObject(Of Products)(_CurrentObject.Products)

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_Session, "StorageMoveInfo_DetailView", False, _newObject)
        End If

    End Sub

#Region "FIFO Listák az összekészlet sorokhoz"
    ''' <summary>
    ''' Progress protocol: with 5 rows selected, InitWork(1, 1, 5) is raised, then five DoWork
    ''' calls, then one FinalWork.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
#End Region

#Region "Árak feltöltése - Átlagár, Legalcsonyabb Beszerzési Ár, FIFO Forint érték"
    Private Sub aGenerateStorageComputedPrice_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateStorageComputedPrice.Execute
        Dim _Session As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

#Region "ValueBar"
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
#End Region
        Try

        ' All rows are changed in the view's object space and saved by one commit after the loop.
        ' An exception skips the commit and propagates, but Finally still raises FinalWork.
        For Each _curStorageComputed As StorageComputed In View.SelectedObjects
#Region "ValueBar"
            RaiseEvent DoWork()
#End Region
            _curStorageComputed.RecalculateAveragePrice()
            _curStorageComputed.RecalculateMinimumPrice()
            _curStorageComputed.RecalculateSumFIFOPriceInHUFFree()
        Next
        _Session.CommitChanges()
        Finally

#Region "ValueBar"
        RaiseEvent FinalWork()
#End Region
        End Try

    End Sub
#End Region

#Region "Csoport állítása - többes kijelölés"
    Private Sub aChangeGroup_StorageComputed_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aChangeGroup_StorageComputed.CustomizePopupWindowParams
        Try
            ' The popup's parameter object lives in its own object space, so editing it does not
            ' touch the view's objects.
            Dim newSession As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _InspectionItemProductsResultPopUp As ChangeGroup_StorageComputed_PopUp = New ChangeGroup_StorageComputed_PopUp(newSession.Session)
            e.View = Application.CreateDetailView(newSession, "ChangeGroup_StorageComputed_PopUp_DetailView", True, _InspectionItemProductsResultPopUp)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aChangeGroup_StorageComputed_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aChangeGroup_StorageComputed.Execute
        Try
            Dim _Session As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' Reads the popup's parameter object. The whole method is wrapped in a handler that
            ' shows any error in a localized message box.
            Dim _ChangeGroup_StorageComputed_PopUp As ChangeGroup_StorageComputed_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ChangeGroup_StorageComputed_PopUp)

            For Each _item As StorageComputed In View.SelectedObjects
                ' PricingMinimum is copied only when Change_PricingMinimum is ticked; GetObject
                ' moves the chosen value into the view's object space before it is assigned.
                If _ChangeGroup_StorageComputed_PopUp.Change_PricingMinimum Then _item.PricingMinimum = _Session.GetObject(Of PricingMinimum)(_ChangeGroup_StorageComputed_PopUp.PricingMinimum)
            Next
            _Session.CommitChanges()


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
#End Region


    ' A FIFO Mennyiség feltöltése
    Private Sub aStorageComputed_Generate_QTT_FIFO_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorageComputed_Generate_QTT_FIFO.Execute
        Try
            ' The audit flag stays off for the whole bulk update, and Finally switches it back on
            ' even when an error occurs.
            GeneralFunction.GLOBAL_HAS_Audit = False
            Dim _Session As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

#Region "ValueBar"
            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
#End Region

            For Each _curStorageComputed As StorageComputed In View.SelectedObjects
#Region "ValueBar"
                RaiseEvent DoWork()
#End Region
                'beolvassuk az adott raktár, termék, bizonylat kombinációban a bevételi sorokat, amik INUSE-ban vannak
                Dim _storageInRowsCollection As New XPCollection(Of StorageInRows)(_Session.Session, CriteriaOperator.Parse("Storage=? AND Products=? AND StorageInHeader.IsStorno=False AND StorageInHeader.IsEditable=False",
                                                                                                                              _curStorageComputed.Storage, _curStorageComputed.Products))
                Dim QTT As Double = 0
                Dim QTT_Out As Double = 0

                'sokaig tartó művelet.
                For Each _Item As StorageInRows In _storageInRowsCollection
                    QTT += _Item.QTT
                    QTT_Out += _Item.QTT_Out
                Next

                ' Remaining FIFO quantity is total received minus total issued: rows with QTT 10
                ' and 5 and QTT_Out 4 and 5 give 15 − 9 = 6.
                _curStorageComputed.QTT_FIFO = QTT - QTT_Out
            Next
            ' One commit saves every row. If an exception occurs first, the commit is skipped and
            ' the changed values stay uncommitted in the view's object space.
            _Session.CommitChanges()


        Catch ex As NullReferenceException
            ' A NullReferenceException gets a fixed message. Any other exception shows its own
            ' message.
            MsgBox("Már megint valami NULL!", MsgBoxStyle.Critical, _
                   "Hiba!")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        Finally
            GeneralFunction.GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try

    End Sub
End Class
