' Lets the user rewrite the Description_ContactRows text of several ImmovablesCostRecord objects
' at once through a popup. Every SelectionChanged event refills a cached selection list. The popup
' is pre-filled from the first selected record in its own object space. When the user confirms,
' the popup's text is copied onto every cached record, the change is committed through the view's
' object space, and the view is refreshed.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo

Public Class ImmovablesCostRecordVC
    Inherits DevExpress.ExpressApp.ViewController
    ' Input DevExpress.ExpressApp.Actions.PopupWindowShowAction from toolbox.
    Protected selection As ArrayList
    ''' <summary>
    ''' While this is True, view_SelectionChanged does not rebuild the cache, so Execute writes to
    ''' whatever was cached last.
    ''' </summary>
    Protected noselect As Boolean = False
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Please put any initialization code after InitializeComponent call.
        ' The method below is required for the Controllers Designer.
        RegisterActions(components)
        selection = New ArrayList
        ' Restricts the controller to views of ImmovablesCostRecord, so the casts in the handlers
        ' below hold.
        TargetObjectType = GetType(ImmovablesCostRecord)


    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform any other actions that require an active View and its associated Frame.
        AddHandler View.SelectionChanged, AddressOf view_SelectionChanged
    End Sub

    Private Sub aDescription_Change_ImmovablesCostRecord_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDescription_Change_ImmovablesCostRecord.CustomizePopupWindowParams
        ' A separate object space keeps the popup object out of the view's unit of work; its text
        ' reaches the records only by being copied in Execute.
        Dim objectspace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' Requires at least one selected object; only the first record's text is shown, even when
        ' several are selected.
        Dim _CurrentObject As ImmovablesCostRecord = TryCast(View.SelectedObjects.Item(0), ImmovablesCostRecord)

        Dim _PopUp As ImmovablesCostRecordDescriptionPopup
        _PopUp = objectspace.CreateObject(Of ImmovablesCostRecordDescriptionPopup)()

        '------DETAIL---------------------------------------------------------------------------
        _PopUp.Description = _CurrentObject.Description_ContactRows
        e.View = Application.CreateDetailView(objectspace, "ImmovablesCostRecordDescriptionPopup_DetailView", False, _PopUp)
    End Sub

    Private Sub aDescription_Change_ImmovablesCostRecord_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDescription_Change_ImmovablesCostRecord.Execute
        Dim obs As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _PopUp As ImmovablesCostRecordDescriptionPopup = TryCast(e.PopupWindow.View.SelectedObjects.Item(0), ImmovablesCostRecordDescriptionPopup)

        Dim _CostCenterTemp As ImmovablesCostRecord
        ' Iterates the cached list rather than View.SelectedObjects, so every record selected when
        ' the popup opened gets the same text, e.g. three selected rows all receive one
        ' description.
        For Each _CostCenterTemp In selection
            '' Modify the business object.
            _CostCenterTemp.Description_ContactRows = _PopUp.Description
        Next

        '' Commit the changes to the database.
        obs.CommitChanges()

        '' Refresh the View.
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.DoExecute()
    End Sub

    Private Sub view_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If View Is Nothing Then Return

        If noselect = False Then
            selection.Clear()
            For Each _CostCenterTemp As ImmovablesCostRecord In View.SelectedObjects
                selection.Add(_CostCenterTemp)
            Next
        End If
    End Sub
End Class
