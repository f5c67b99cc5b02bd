' Turns fixed assets selected in a list view into a usage document: one FixedAssetsUsingHeader,
' FixedAssetsUsingRows for the assets, and then a report preview for that header.
' view_SelectionChanged copies the selection into _selection. _noselect freezes that copy while a
' popup is open, so later selection events cannot change what gets processed.
' aToDocuments_FixAssets gives the assets to the cost holder, customer or person chosen in the
' popup. aToDocumentsD_FixAssets clears the holder the assets currently have. aPrintFixedAssets
' reprints the report of a selected header.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Persistent.Validation

Partial Public Class FixedAssetsVC
    Inherits ViewController
    ''' <summary>
    ''' Snapshot of the selected FixedAssets. view_SelectionChanged fills it, and both Execute
    ''' handlers iterate it instead of the live selection.
    ''' </summary>
    Protected _selection As ArrayList
    ''' <summary>
    ''' True from the moment a popup opens until it is cancelled or executed. While it is True,
    ''' selection events leave _selection untouched.
    ''' </summary>
    Private _noselect As Boolean = False
    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(components)
        _selection = New ArrayList()
    End Sub


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Like with * matches every view id that starts with FixedAssets_ListView, so all such
        ' list views share the selection tracking.
        If View.Id Like "FixedAssets_ListView*" Then AddHandler View.SelectionChanged, AddressOf view_SelectionChanged
        ' In the popup's detail view, this hooks the dialog's OK action so the popup object is
        ' validated before the accept goes through.
        If View.Id = "FixedAssetsUsingPopup_DetailView" Then AddHandler Frame.GetController(Of DialogController)().AcceptAction.Executing,
            AddressOf FixedAssetsUsingPopup_DetailViewAcceptAction_Executing
    End Sub
    Private Sub aToDocuments_FixAssets_Cancel(sender As Object, e As EventArgs) Handles aToDocuments_FixAssets.Cancel
        _noselect = False
    End Sub

    Private Sub aToDocuments_FixAssets_CustomizePopupWindowParams(sender As Object,
                                                                  e As CustomizePopupWindowParamsEventArgs) Handles aToDocuments_FixAssets.CustomizePopupWindowParams
        ' Set before the popup is shown, so the current selection stays as the snapshot that
        ' Execute will process.
        _noselect = True
        ' The popup object lives in its own new object space. That is why Execute pulls its
        ' references into the view's object space with GetObject.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim aFixedAssetsUsingPopup As FixedAssetsUsingPopup = os.CreateObject(Of FixedAssetsUsingPopup)()

        aFixedAssetsUsingPopup.FixedAssetsUsingMoveType = eFixedAssetsUsingMoveType.eOut
        e.View = Application.CreateDetailView(os, "FixedAssetsUsingPopup_DetailView", True, aFixedAssetsUsingPopup)
    End Sub

    Private Sub aToDocuments_FixAssets_Execute(sender As Object,
                                               e As PopupWindowShowActionExecuteEventArgs) Handles aToDocuments_FixAssets.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim aFixedAssetsUsingPopup As FixedAssetsUsingPopup = TryCast(e.PopupWindow.View.SelectedObjects(0),
            FixedAssetsUsingPopup)
        Dim aFixedAssets As FixedAssets
        Dim aCounter As Long = 0
        Dim aFixedAssetsUsingHeader As FixedAssetsUsingHeader = Nothing
        Dim aFixedAssetsUsingRows As FixedAssetsUsingRows = Nothing
        For Each aFixedAssets In _selection
            If aCounter = 0 Then
                aFixedAssetsUsingHeader = os.CreateObject(Of FixedAssetsUsingHeader)()
                aFixedAssetsUsingHeader.CustomersFrom = os.GetObject(Of CustomersFrom)(aFixedAssets.CustomersFrom)
                aFixedAssetsUsingHeader.FixedAssetsUsingMoveType = eFixedAssetsUsingMoveType.eOut
                aFixedAssetsUsingHeader.FixedAssetsUsingType = aFixedAssetsUsingPopup.FixedAssetsUsingType
                ' GetObject brings the popup's chosen objects into the view's object space, so the
                ' header refers to objects that the single commit below can save.
                aFixedAssetsUsingHeader.FixedAssetsUsingParameters =
                    os.GetObject(Of FixedAssetsUsingParameters)(aFixedAssetsUsingPopup.FixedAssetsUsingParameters)
                aFixedAssetsUsingHeader.DateExecution = aFixedAssetsUsingPopup.DateExecution

                ' Only the target matching the chosen type is copied; the header's other two
                ' target references stay unset.
                Select Case aFixedAssetsUsingPopup.FixedAssetsUsingType
                    Case eFixedAssetsUsingType.eCostHolder
                        aFixedAssetsUsingHeader.CostHolder = os.GetObject(Of CostHolder)(aFixedAssetsUsingPopup.CostHolder)
                    Case eFixedAssetsUsingType.eCustomers
                        aFixedAssetsUsingHeader.Customers = os.GetObject(Of Customers)(aFixedAssetsUsingPopup.Customers)
                    Case eFixedAssetsUsingType.eHRPerson
                        aFixedAssetsUsingHeader.HRperson = os.GetObject(Of HRPerson)(aFixedAssetsUsingPopup.HRPerson)
                End Select
                aCounter = aCounter + 1
            End If
            aFixedAssetsUsingRows = os.CreateObject(Of FixedAssetsUsingRows)()
            aFixedAssetsUsingRows.FixedAssetsUsingHeader = aFixedAssetsUsingHeader
            aFixedAssetsUsingRows.FixedAssets = aFixedAssets
            ' All three usage references are cleared before the chosen one is set, so each asset
            ' ends with at most one holder. For example, an asset that was with a person and is
            ' now given to a cost holder loses the person link.
            aFixedAssets.CostHolder_Using = Nothing
            aFixedAssets.HRPerson_Using = Nothing
            aFixedAssets.Customers_Using = Nothing
            Select Case aFixedAssetsUsingPopup.FixedAssetsUsingType
                Case eFixedAssetsUsingType.eCostHolder
                    aFixedAssets.CostHolder_Using = os.GetObject(Of CostHolder)(aFixedAssetsUsingPopup.CostHolder)
                Case eFixedAssetsUsingType.eCustomers
                    aFixedAssets.Customers_Using = os.GetObject(Of Customers)(aFixedAssetsUsingPopup.Customers)
                Case eFixedAssetsUsingType.eHRPerson
                    aFixedAssets.HRPerson_Using = os.GetObject(Of HRPerson)(aFixedAssetsUsingPopup.HRPerson)
            End Select
        Next
        ' One commit saves the header, every row and all asset changes together.
        os.CommitChanges()
        ' The refresh runs while _noselect is still True, so any selection events it raises do not
        ' rebuild _selection.
        View.Refresh()
        _noselect = False

        'RIPORT NYOMTATÁS
        Dim rd As ReportData = aFixedAssetsUsingHeader.FixedAssetsUsingParameters.ReportData
        ' The report comes from the usage parameters chosen in the popup. This check runs after
        ' the commit, so the document is already saved when it throws.
        If rd Is Nothing Then
            Throw New Exception("*Nincs beállítva riport!")
        End If
        ' The preview is filtered to the rows whose header has this DocumentNumber, which shows
        ' only the document just created.
        Me.Frame.GetController(Of ReportServiceController)().ShowPreview(rd, CriteriaOperator.Parse("FixedAssetsUsingHeader.DocumentNumber =?",
                     aFixedAssetsUsingHeader.DocumentNumber), True)
    End Sub

    Private Sub view_SelectionChanged(sender As Object, e As EventArgs)
        Dim aCount As Long = 0
        If View Is Nothing Then Return
        If View.Id Like "FixedAssets_ListView*" Then

            If _noselect = False Then
                ' The snapshot is rebuilt from scratch on each change, so deselected assets drop
                ' out. The For Each cast expects every selected object to be a FixedAssets.
                _selection.Clear()
                For Each oFixedAssets As FixedAssets In View.SelectedObjects

                    _selection.Add(oFixedAssets)

                Next
            End If
        End If

    End Sub

    Private Sub aToDocumentsD_FixAssets_Cancel(sender As Object, e As EventArgs) Handles aToDocumentsD_FixAssets.Cancel
        _noselect = False
    End Sub

    Private Sub aToDocumentsD_FixAssets_CustomizePopupWindowParams(sender As Object,
                                                                   e As CustomizePopupWindowParamsEventArgs) _
        Handles aToDocumentsD_FixAssets.CustomizePopupWindowParams
        ' Same popup as the outgoing action, but marked eIn. The matching Execute reads only the
        ' parameters and DateExecution from it and takes the holder from the assets themselves.
        _noselect = True
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim aFixedAssetsUsingPopup As FixedAssetsUsingPopup = os.CreateObject(Of FixedAssetsUsingPopup)()

        aFixedAssetsUsingPopup.FixedAssetsUsingMoveType = eFixedAssetsUsingMoveType.eIn
        e.View = Application.CreateDetailView(os, "FixedAssetsUsingPopup_DetailView", True, aFixedAssetsUsingPopup)
    End Sub

    Private Sub aToDocumentsD_FixAssets_Execute(sender As Object,
                                                e As PopupWindowShowActionExecuteEventArgs) _
        Handles aToDocumentsD_FixAssets.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim aFixedAssetsUsingPopup As FixedAssetsUsingPopup = TryCast(e.PopupWindow.View.SelectedObjects(0),
            FixedAssetsUsingPopup)
        Dim aFixedAssets As FixedAssets = Nothing
        Dim aCounter As Long = 0
        Dim aFixedAssetsUsingHeader As FixedAssetsUsingHeader = Nothing
        Dim aFixedAssetsUsingRows As FixedAssetsUsingRows = Nothing
        For Each aFixedAssets In _selection

            ' The first asset decides the header: its current holder becomes the header's type and
            ' target. The checks run Customers, HRPerson, then CostHolder, so if an asset had more
            ' than one set, the last match wins. For example, a customer plus a cost holder gives
            ' eCostHolder.
            If aCounter = 0 Then
                aFixedAssetsUsingHeader = os.CreateObject(Of FixedAssetsUsingHeader)()
                aFixedAssetsUsingHeader.CustomersFrom = os.GetObject(Of CustomersFrom)(aFixedAssets.CustomersFrom)
                aFixedAssetsUsingHeader.FixedAssetsUsingMoveType = eFixedAssetsUsingMoveType.eIn
                aFixedAssetsUsingHeader.FixedAssetsUsingParameters =
                    os.GetObject(Of FixedAssetsUsingParameters)(aFixedAssetsUsingPopup.FixedAssetsUsingParameters)
                aFixedAssetsUsingHeader.DateExecution = aFixedAssetsUsingPopup.DateExecution

                If aFixedAssets.Customers_Using IsNot Nothing Then
                    aFixedAssetsUsingHeader.FixedAssetsUsingType = eFixedAssetsUsingType.eCustomers
                    aFixedAssetsUsingHeader.Customers = os.GetObject(Of Customers)(aFixedAssets.Customers_Using)
                End If
                If aFixedAssets.HRPerson_Using IsNot Nothing Then
                    aFixedAssetsUsingHeader.FixedAssetsUsingType = eFixedAssetsUsingType.eHRPerson
                    aFixedAssetsUsingHeader.HRperson = os.GetObject(Of HRPerson)(aFixedAssets.HRPerson_Using)
                End If
                If aFixedAssets.CostHolder_Using IsNot Nothing Then
                    aFixedAssetsUsingHeader.FixedAssetsUsingType = eFixedAssetsUsingType.eCostHolder
                    aFixedAssetsUsingHeader.CostHolder = os.GetObject(Of CostHolder)(aFixedAssets.CostHolder_Using)
                End If
            End If
            ' The first asset always gets a row. Its holder references are cleared only here,
            ' after the header has already read them above.
            If aCounter = 0 Then
                aFixedAssetsUsingRows = os.CreateObject(Of FixedAssetsUsingRows)()
                aFixedAssetsUsingRows.FixedAssetsUsingHeader = aFixedAssetsUsingHeader
                aFixedAssetsUsingRows.FixedAssets = aFixedAssets
                aFixedAssets.CostHolder_Using = Nothing
                aFixedAssets.HRPerson_Using = Nothing
                aFixedAssets.Customers_Using = Nothing
            Else
                ' A later asset gets a row only if its holder is the same object as the header's.
                ' Is compares identity, which holds because both sides come from the view's object
                ' space. For example, if the first asset has cost holder A, the second has A and
                ' the third has B, rows are made for the first two and the third keeps B.
                If aFixedAssets.CostHolder_Using Is aFixedAssetsUsingHeader.CostHolder And
                    aFixedAssets.CostHolder_Using IsNot Nothing Then

                    aFixedAssetsUsingRows = os.CreateObject(Of FixedAssetsUsingRows)()
                    aFixedAssetsUsingRows.FixedAssetsUsingHeader = aFixedAssetsUsingHeader
                    aFixedAssetsUsingRows.FixedAssets = aFixedAssets
                    aFixedAssets.CostHolder_Using = Nothing
                    aFixedAssets.HRPerson_Using = Nothing
                    aFixedAssets.Customers_Using = Nothing
                ElseIf aFixedAssets.Customers_Using Is aFixedAssetsUsingHeader.Customers And
                    aFixedAssets.Customers_Using IsNot Nothing Then

                    aFixedAssetsUsingRows = os.CreateObject(Of FixedAssetsUsingRows)()
                    aFixedAssetsUsingRows.FixedAssetsUsingHeader = aFixedAssetsUsingHeader
                    aFixedAssetsUsingRows.FixedAssets = aFixedAssets
                    aFixedAssets.CostHolder_Using = Nothing
                    aFixedAssets.HRPerson_Using = Nothing
                    aFixedAssets.Customers_Using = Nothing
                ElseIf aFixedAssets.HRPerson_Using Is aFixedAssetsUsingHeader.HRperson And
                    aFixedAssets.HRPerson_Using IsNot Nothing Then

                    aFixedAssetsUsingRows = os.CreateObject(Of FixedAssetsUsingRows)()
                    aFixedAssetsUsingRows.FixedAssetsUsingHeader = aFixedAssetsUsingHeader
                    aFixedAssetsUsingRows.FixedAssets = aFixedAssets
                    aFixedAssets.CostHolder_Using = Nothing
                    aFixedAssets.HRPerson_Using = Nothing
                    aFixedAssets.Customers_Using = Nothing
                End If
            End If
            ' From the second asset on, every asset goes through the matching branches above.
            aCounter = 1
        Next
        os.CommitChanges()
        View.Refresh()
        _noselect = False
        Dim rd As ReportData = aFixedAssetsUsingHeader.FixedAssetsUsingParameters.ReportData
        If rd Is Nothing Then
            Throw New Exception("*Nincs beállítva riport!")
        End If
        Me.Frame.GetController(Of ReportServiceController)().ShowPreview(rd, CriteriaOperator.Parse("FixedAssetsUsingHeader.DocumentNumber =?",
                     aFixedAssetsUsingHeader.DocumentNumber), True)
    End Sub
    ''' <summary>
    ''' Validates the popup's object against the DialogOk_Contexts rules. A failed rule raises an
    ''' error during Executing, which keeps the dialog from accepting.
    ''' </summary>
    Private Sub FixedAssetsUsingPopup_DetailViewAcceptAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, "DialogOk_Contexts")
    End Sub

    Private Sub aPrintFixedAssets_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aPrintFixedAssets.Execute
        Try
            ' Works only when the first selected object is a FixedAssetsUsingHeader; any other
            ' selection is reported through the message box below.
            Dim aFixedAssetsUsingHeader As FixedAssetsUsingHeader = TryCast(View.SelectedObjects(0),
                                FixedAssetsUsingHeader)
            If aFixedAssetsUsingHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim rd As ReportData = aFixedAssetsUsingHeader.FixedAssetsUsingParameters.ReportData
            If rd Is Nothing Then
                Throw New Exception("*Nincs beállítva riport!")
            End If
            Me.Frame.GetController(Of ReportServiceController)().ShowPreview(rd, CriteriaOperator.Parse("FixedAssetsUsingHeader.DocumentNumber =?",
                         aFixedAssetsUsingHeader.DocumentNumber), True)


        Catch ex As Exception
            ' Every error in the block, including the missing-report case, ends here as a critical
            ' message box with a localized caption instead of propagating.
            MsgBox(ex.Message, MsgBoxStyle.Critical,
                   String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions",
                                                                "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class
