' A DevExpress XAF view controller for TakeoverProtocolHeader screens that hides standard
' controllers on certain views and runs six simple actions. In the header detail view,
' aToTable_TPR builds a TakeoverProtocolRows record from the header's row_Installation and
' row_UniqueObjects input fields, aToTableD_TPR deletes the selected rows, and aFinalize_TPR locks
' the header by setting IsEditable to False and previews its report. In the header list view,
' aStorno_TPR sets IsStorno and releases the installations, aPrint_TPR previews the report, and
' aBakToEdit_TPR reopens a locked header for editing. On the finalized rows list view, opening a
' row is redirected to its header's detail view in a separate window.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Persistent.Base.General

Public Class TakeOverProtocolVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Owns the six actions created in InitializeComponent and is disposed together with them in
    ''' Dispose.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Each action is wired to its handler by a Handles clause further down, and its Id, target
    ''' type and view type decide where XAF shows it.
    ''' </summary>
    Friend WithEvents aToTable_TPR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_TPR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalize_TPR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorno_TPR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrint_TPR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBakToEdit_TPR As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' The parameterless constructor runs first, so the actions already exist when the
        ' container takes ownership of this controller.
        MyClass.New()
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aToTable_TPR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_TPR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinalize_TPR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStorno_TPR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPrint_TPR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aBakToEdit_TPR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aToTable_TPR
        '
        Me.aToTable_TPR.Caption = "aToTable_TPR"
        Me.aToTable_TPR.Category = "aToTable_TPR"
        Me.aToTable_TPR.ConfirmationMessage = Nothing
        Me.aToTable_TPR.Id = "aToTable_TPR"
        Me.aToTable_TPR.ImageName = Nothing
        Me.aToTable_TPR.Shortcut = Nothing
        Me.aToTable_TPR.Tag = Nothing
        Me.aToTable_TPR.TargetObjectsCriteria = Nothing
        Me.aToTable_TPR.TargetObjectType = GetType(TakeoverProtocolHeader)
        Me.aToTable_TPR.TargetViewId = ""
        Me.aToTable_TPR.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_TPR.ToolTip = Nothing
        Me.aToTable_TPR.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTableD_TPR
        '
        Me.aToTableD_TPR.Caption = "aToTableD_TPR"
        Me.aToTableD_TPR.Category = "aToTableD_TPR"
        Me.aToTableD_TPR.ConfirmationMessage = Nothing
        Me.aToTableD_TPR.Id = "aToTableD_TPR"
        Me.aToTableD_TPR.ImageName = Nothing
        Me.aToTableD_TPR.Shortcut = Nothing
        Me.aToTableD_TPR.Tag = Nothing
        Me.aToTableD_TPR.TargetObjectsCriteria = Nothing
        Me.aToTableD_TPR.TargetObjectType = GetType(TakeoverProtocolHeader)
        Me.aToTableD_TPR.TargetViewId = ""
        Me.aToTableD_TPR.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTableD_TPR.ToolTip = Nothing
        Me.aToTableD_TPR.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aFinalize_TPR
        '
        Me.aFinalize_TPR.Caption = "aFinalize_TPR"
        Me.aFinalize_TPR.Category = "ObjectsCreation"
        Me.aFinalize_TPR.ConfirmationMessage = "Do you want to execute command?"
        Me.aFinalize_TPR.Id = "aFinalize_TPR"
        Me.aFinalize_TPR.ImageName = Nothing
        Me.aFinalize_TPR.Shortcut = Nothing
        Me.aFinalize_TPR.Tag = Nothing
        Me.aFinalize_TPR.TargetObjectsCriteria = Nothing
        Me.aFinalize_TPR.TargetObjectType = GetType(TakeoverProtocolHeader)
        Me.aFinalize_TPR.TargetViewId = ""
        Me.aFinalize_TPR.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFinalize_TPR.ToolTip = Nothing
        Me.aFinalize_TPR.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aStorno_TPR
        '
        Me.aStorno_TPR.Caption = "aStorno_TPR"
        Me.aStorno_TPR.Category = ""
        Me.aStorno_TPR.ConfirmationMessage = "Do you want to execute command?"
        Me.aStorno_TPR.Id = "aStorno_TPR"
        Me.aStorno_TPR.ImageName = Nothing
        Me.aStorno_TPR.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorno_TPR.Shortcut = Nothing
        Me.aStorno_TPR.Tag = Nothing
        Me.aStorno_TPR.TargetObjectsCriteria = "IsEditable=False AND IsStorno=False"
        Me.aStorno_TPR.TargetObjectType = GetType(TakeoverProtocolHeader)
        Me.aStorno_TPR.TargetViewId = ""
        Me.aStorno_TPR.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aStorno_TPR.ToolTip = Nothing
        Me.aStorno_TPR.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aPrint_TPR
        '
        Me.aPrint_TPR.Caption = "aPrint_TPR"
        Me.aPrint_TPR.Category = ""
        Me.aPrint_TPR.ConfirmationMessage = Nothing
        Me.aPrint_TPR.Id = "aPrint_TPR"
        Me.aPrint_TPR.ImageName = Nothing
        Me.aPrint_TPR.Shortcut = Nothing
        Me.aPrint_TPR.Tag = Nothing
        Me.aPrint_TPR.TargetObjectsCriteria = Nothing
        Me.aPrint_TPR.TargetObjectType = GetType(TakeoverProtocolHeader)
        Me.aPrint_TPR.TargetViewId = Nothing
        Me.aPrint_TPR.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aPrint_TPR.ToolTip = Nothing
        Me.aPrint_TPR.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aBakToEdit_TPR
        '
        Me.aBakToEdit_TPR.Caption = "aBakToEdit_TPR"
        Me.aBakToEdit_TPR.Category = "ObjectsCreation"
        Me.aBakToEdit_TPR.ConfirmationMessage = "Do you want to execute command?"
        Me.aBakToEdit_TPR.Id = "aBakToEdit_TPR"
        Me.aBakToEdit_TPR.ImageName = Nothing
        Me.aBakToEdit_TPR.Shortcut = Nothing
        Me.aBakToEdit_TPR.Tag = Nothing
        Me.aBakToEdit_TPR.TargetObjectsCriteria = Nothing
        Me.aBakToEdit_TPR.TargetObjectType = GetType(TakeoverProtocolHeader)
        Me.aBakToEdit_TPR.TargetViewId = Nothing
        Me.aBakToEdit_TPR.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aBakToEdit_TPR.ToolTip = Nothing
        Me.aBakToEdit_TPR.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the Visual Studio Component Designer.
        InitializeComponent()

        ' Must come after InitializeComponent, because it registers the action instances that the
        ' designer code has just created.
        Me.RegisterActions(components)

    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Each View.Id branch deactivates standard controllers under the empty-string key, and
        ' OnDeactivated sets the same key back to True for the same view id. A key that differs
        ' between the two methods would leave a controller deactivated.
        If View.Id = "TakeoverProtocolHeader_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "TakeoverProtocolHeader_TakeOverProtocolRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        If View.Id = "TakeoverProtocolRows_ListView_Finalized" Then

            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            ' Each AddHandler here is paired with a RemoveHandler in OnDeactivated. Repeated
            ' activations of the same frame therefore keep one subscription, rather than running
            ' the redirect handler several times.
            AddHandler Frame.GetController(Of ListViewProcessCurrentObjectController).ProcessCurrentObjectAction.Executing, AddressOf TakeoverProtocolRows_ListView_Finalized_ProcessCurrentObjectAction_Executing
        End If

        If View.Id = "TakeoverProtocolHeader_DetailView" Then
            ''' Ide deactivate
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

    End Sub
    ''' <summary>
    ''' Mirrors OnActivated branch by branch, re-enabling the same controllers under the same key.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "TakeoverProtocolHeader_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "TakeoverProtocolHeader_TakeOverProtocolRows_ListView" Then
            ''' Ide activate
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "TakeoverProtocolRows_ListView_Finalized" Then

            ''' Ide activate
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            RemoveHandler Frame.GetController(Of ListViewProcessCurrentObjectController).ProcessCurrentObjectAction.Executing, AddressOf TakeoverProtocolRows_ListView_Finalized_ProcessCurrentObjectAction_Executing
        End If

        If View.Id = "TakeoverProtocolHeader_DetailView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

    End Sub

    ''' <summary>
    ''' Takes the header from the detail view and checks that row_Installation is filled. It then
    ''' creates one row carrying the header, the installation and the row_UniqueObjects value, and
    ''' commits. For example, picking an installation and pressing the action adds one row and
    ''' clears the pickers for the next entry.
    ''' </summary>
    Private Sub aToTable_TPR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_TPR.Execute
        Dim TPR_Os As XPObjectSpace
        Dim TPR_Header As TakeoverProtocolHeader
        Dim TPR As TakeoverProtocolRows

        Try


            TPR_Os = DirectCast(View.ObjectSpace, XPObjectSpace)
            TPR_Header = TryCast(View.SelectedObjects(0), TakeoverProtocolHeader)
            ' Both null checks throw before any object is created, so a failed call leaves the
            ' object space unchanged.
            If TPR_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            If TPR_Header.row_Installation Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            TPR = TPR_Os.CreateObject(Of TakeoverProtocolRows)()
            TPR.TakeoverProtocolHeader = TPR_Header
            TPR.Installation = TPR_Header.row_Installation
            TPR.UniqueObjects = TPR_Header.row_UniqueObjects
            ' Back-link from the installation to its row. aToTableD_TPR and aStorno_TPR clear this
            ' link again when rows are removed or a protocol is cancelled.
            TPR_Header.row_Installation.TakeoverProtocolRows = TPR


            TPR_Os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Runs after success and failure alike. It empties the two input fields and moves
            ' focus to the row_Installation editor, so the next row can be entered at once.
            TPR_Header = TryCast(View.SelectedObjects(0), TakeoverProtocolHeader)
            TPR_Header.row_Installation = Nothing
            TPR_Header.row_UniqueObjects = Nothing
            Dim viewItem As ViewItem = (TryCast(View, DetailView)).FindItem("row_Installation")
            If viewItem IsNot Nothing Then
                Dim control As Object = viewItem.Control
                ' The control is typed as Object, so Focus is called late-bound on whatever editor
                ' control the platform created.
                control.Focus()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Works on the rows selected in the nested TakeOverProtocolRows list editor, not on the
    ''' header's own selection.
    ''' </summary>
    Private Sub aToTableD_TPR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_TPR.Execute
        Dim TPR_Os As XPObjectSpace
        Dim TPR_Header As TakeoverProtocolHeader
        Dim TPR_Collection As ArrayList
        Dim ListProperty As DevExpress.ExpressApp.Editors.ListPropertyEditor

        Try
            TPR_Os = DirectCast(View.ObjectSpace, XPObjectSpace)
            TPR_Header = TryCast(View.SelectedObjects(0), TakeoverProtocolHeader)
            If TPR_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ListProperty = DirectCast(TryCast(View, DetailView).FindItem("TakeOverProtocolRows"), ListPropertyEditor)
            ' An empty selection throws before any link is cleared or any row is deleted.
            If ListProperty.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kiválasztva egy sor sem!")

            TPR_Collection = New ArrayList
            For Each obj As TakeoverProtocolRows In ListProperty.ListView.SelectedObjects
                ' Clears each installation's back-link before deleting, so no installation is left
                ' pointing at a deleted row.
                obj.Installation.TakeoverProtocolRows = Nothing
                TPR_Collection.Add(obj)
            Next

            TPR_Os.Delete(TPR_Collection)
            TPR_Os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' The refresh only happens when this controller's frame is a NestedFrame; otherwise it
            ' is skipped.
            Dim nst As NestedFrame = TryCast(Frame, NestedFrame)
            If Not nst Is Nothing Then
                nst.View.ObjectSpace.Refresh()
            End If

        End Try

    End Sub

    Private Sub aFinalize_TPR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalize_TPR.Execute
        Dim TPR_Os As XPObjectSpace
        Dim TPR_Header As TakeoverProtocolHeader
        Dim TPR_Report As ReportData
        Try
            TPR_Os = DirectCast(View.ObjectSpace, XPObjectSpace)
            TPR_Header = TryCast(View.SelectedObjects(0), TakeoverProtocolHeader)
            If TPR_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            ' A header without rows is rejected before it is locked.
            If TPR_Header.TakeOverProtocolRows.Count = 0 Then Throw New Exception("*Legalább egy sornak lennie kell, üres átadást nem lehet véglegesíteni!")
            TPR_Header.IsEditable = False
            ' The commit comes before the report checks. If the report is missing, the header is
            ' still saved as not editable, and the exception only skips the preview and the view
            ' close.
            TPR_Os.CommitChanges()

            If TPR_Header.TakeoverProtocolType.ReportData Is Nothing Then Throw New Exception("*Nincs beállítva nyomtatvány!" & vbCrLf & "Nem lehet bizonylatot nyomtatni. Kérem, ellenőrizze!")

            ' Looks the report up by Oid in this controller's object space, with the
            ' in-transaction flag set to True.
            TPR_Report = TPR_Os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", TPR_Header.TakeoverProtocolType.ReportData.Oid), True)
            If Not TPR_Report Is Nothing Then
                ' The preview criteria restrict the report to records whose TakeoverProtocolHeader
                ' has this header's DocumentNumber. If the lookup returns Nothing, no preview is
                ' shown, but the view is still closed.
                Frame.GetController(Of ReportServiceController).ShowPreview(DirectCast(TPR_Report, IReportData), CriteriaOperator.Parse("TakeoverProtocolHeader.DocumentNumber=?", TPR_Header.DocumentNumber), True)
            End If
            View.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' The action's TargetObjectsCriteria already limits it to a single selected header with
    ''' IsEditable=False and IsStorno=False. The IsEditable test below repeats that rule inside the
    ''' handler.
    ''' </summary>
    Private Sub aStorno_TPR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorno_TPR.Execute
        Dim TPR_Os As XPObjectSpace
        Dim TPR_Header As TakeoverProtocolHeader
        Dim obj As TakeoverProtocolRows
        Try
            TPR_Os = DirectCast(View.ObjectSpace, XPObjectSpace)
            TPR_Header = TryCast(View.SelectedObjects(0), TakeoverProtocolHeader)
            If TPR_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            If TPR_Header.IsEditable Then Throw New Exception("*Csak végleges átadást lehet sztornírozni!")
            TPR_Header.IsStorno = True


            ' Clears the back-link on every row's installation, so those installations are no
            ' longer tied to the cancelled protocol. The rows themselves are kept.
            For Each obj In TPR_Header.TakeOverProtocolRows
                obj.Installation.TakeoverProtocolRows = Nothing
            Next

            TPR_Os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same report lookup as aFinalize_TPR. Here, however, a failed lookup throws
    ''' instead of being skipped silently.
    ''' </summary>
    Private Sub aPrint_TPR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrint_TPR.Execute
        Dim TPR_Os As XPObjectSpace
        Dim TPR_Header As TakeoverProtocolHeader
        Dim TPR_Report As ReportData

        Try
            TPR_Os = DirectCast(View.ObjectSpace, XPObjectSpace)
            TPR_Header = TryCast(View.SelectedObjects(0), TakeoverProtocolHeader)
            If TPR_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If TPR_Header.TakeoverProtocolType.ReportData Is Nothing Then Throw New Exception("*Nincs beállítva nyomtatvány!" & vbCrLf & "Nem lehet bizonylatot nyomtatni. Kérem, ellenőrizze!")
            TPR_Report = TPR_Os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", TPR_Header.TakeoverProtocolType.ReportData.Oid), True)
            If TPR_Report Is Nothing Then Throw New Exception("*Nincs beállítva nyomtatvány!")

            Frame.GetController(Of ReportServiceController).ShowPreview(DirectCast(TPR_Report, IReportData), CriteriaOperator.Parse("TakeoverProtocolHeader.DocumentNumber=?", TPR_Header.DocumentNumber), True)
            ' Closes the list view after the preview has been requested.
            View.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Unlocks the selected header in the list view's object space and commits. It then opens the
    ''' header's detail view in a separate, newly created object space.
    ''' </summary>
    Private Sub aBakToEdit_TPR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBakToEdit_TPR.Execute
        Dim TPR_Os, TPR_Os_DV As XPObjectSpace
        Dim TPR_Header As TakeoverProtocolHeader

        Try
            TPR_Os = DirectCast(View.ObjectSpace, XPObjectSpace)
            ' Created before the header checks, which is why the Catch block disposes it when the
            ' handler fails.
            TPR_Os_DV = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
            TPR_Header = TryCast(View.SelectedObjects(0), TakeoverProtocolHeader)
            If TPR_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            TPR_Header.IsEditable = True
            TPR_Os.CommitChanges()

            ' GetObject loads the just-committed header into the new object space. XAF shows the
            ' view assigned to CreatedView once the action completes.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(TPR_Os_DV, "TakeoverProtocolHeader_DetailView", False, TPR_Os_DV.GetObject(TPR_Header))

        Catch ex As Exception
            If TPR_Os_DV IsNot Nothing Then TPR_Os_DV.Dispose()
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Cancels the default open-row processing first, so only the header detail view below is shown
    ''' for a finalized row.
    ''' </summary>
    Private Sub TakeoverProtocolRows_ListView_Finalized_ProcessCurrentObjectAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        e.Cancel = True
        Dim TPR_Os_DV As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim TPR As TakeoverProtocolRows = TryCast(Me.View.SelectedObjects(0), TakeoverProtocolRows)
        ' The row's parent header is what gets opened, not the row itself.
        Dim TPR_Header As TakeoverProtocolHeader = TPR.TakeoverProtocolHeader


        Dim svp As New ShowViewParameters()
        Dim svs As New ShowViewSource(Frame, Nothing)


        ' The header is loaded into a fresh object space, so edits in the new window do not share
        ' state with this list view.
        svp.CreatedView = Application.CreateDetailView(TPR_Os_DV, "TakeoverProtocolHeader_DetailView", False, TPR_Os_DV.GetObject(TPR_Header))
        ' Together with TargetWindow.NewWindow, this requests a separate window instead of
        ' replacing the current view.
        svp.NewWindowTarget = DevExpress.ExpressApp.NewWindowTarget.Separate
        svp.TargetWindow = DevExpress.ExpressApp.TargetWindow.NewWindow

        Application.ShowViewStrategy.ShowView(svp, svs)
    End Sub

End Class
