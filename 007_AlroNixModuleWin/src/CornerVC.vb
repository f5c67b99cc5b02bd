' Gives the Corner detail view a spreadsheet import and turns its rows into general-ledger
' records. When the detail view's Excel editor control is created, the spread is filled from the
' Corner's stored ExcelFile through a temp file, and every save writes the spread back into a new
' FileData. Three actions read that spread through the shared _FpSpread field. Check names creates
' the invoice and customer name parameter records that are missing. Create GL accounts refuses to
' run until every invoice name parameter has a Controlling, then builds GLAccounts headers and
' GLRows lines in its own UnitOfWork. Remove GL accounts deletes what an import created. On the
' parameter and GL list views, standard controllers are switched off while the view is shown and
' switched back on when it is left.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports Microsoft.VisualBasic.ApplicationServices
Imports DevExpress.Persistent.BaseImpl
Imports System.IO
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid
Imports System.Reflection
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Updating
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports System.ComponentModel
Imports AlroNix.[Module]
Imports DevExpress.XtraLayout
Imports DevExpress.XtraEditors
Imports FarPoint.Win.Spread
Imports exontrol.exg2antt
Imports exontrol.exprint
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.UpgradeHelpers
Imports FarPoint.Win.Spread.Design
Imports System.Collections
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports AlroNix.[Module].GLFunctions
Imports AlroNix.[Module].GeneralFunction

Public Class CornerVC
    Inherits ViewController

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' One progress form shared by all three actions; every Initwork is paired with a FinalWork,
    ''' including on the error paths before an exception leaves the action.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass
    ''' <summary>
    ''' Set only in ExcelControlViewItem_ControlCreated. The save handler and all three actions read
    ''' the sheet through it, so they rely on the detail view's Excel control having been created
    ''' first.
    ''' </summary>
    Private _FpSpread As FpSpread
    ''' <summary>
    ''' Holds the grid editor of the customer name parameters list view, so GridView_ShownEditor can
    ''' read the focused row of that grid.
    ''' </summary>
    Private _GridListEditor As GridListEditor

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's own parameterless constructor, so the actions are created
        ' and registered before the controller joins the container.
        MyClass.New()

        ' Adding the controller to the container lets the container dispose it along with its
        ' other components.
        Container.Add(Me)
    End Sub

    Public Sub New()

        InitializeComponent()
        ' Registers the three SimpleActions that InitializeComponent put into components, so the
        ' framework shows them for their TargetViewId.
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.

    End Sub

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose, not on a finalizer pass.
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCreateGLAccounts_Corner = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCheckName_Corner = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aRemoveGLAccounts_Corner = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aCreateGLAccounts_Corner
        '
        Me.aCreateGLAccounts_Corner.Caption = "Create GL Accounts"
        Me.aCreateGLAccounts_Corner.ConfirmationMessage = "Do you want to execute ?"
        Me.aCreateGLAccounts_Corner.Id = "aCreateGLAccounts_Corner"
        Me.aCreateGLAccounts_Corner.ImageName = Nothing
        Me.aCreateGLAccounts_Corner.Shortcut = Nothing
        Me.aCreateGLAccounts_Corner.Tag = Nothing
        Me.aCreateGLAccounts_Corner.TargetObjectsCriteria = Nothing
        Me.aCreateGLAccounts_Corner.TargetViewId = "Corner_DetailView"
        Me.aCreateGLAccounts_Corner.ToolTip = Nothing
        Me.aCreateGLAccounts_Corner.TypeOfView = Nothing
        '
        'aCheckName_Corner
        '
        Me.aCheckName_Corner.Caption = "Check names"
        Me.aCheckName_Corner.ConfirmationMessage = "Do you want to execute ?"
        Me.aCheckName_Corner.Id = "aCheckName_Corner"
        Me.aCheckName_Corner.ImageName = Nothing
        Me.aCheckName_Corner.Shortcut = Nothing
        Me.aCheckName_Corner.Tag = Nothing
        Me.aCheckName_Corner.TargetObjectsCriteria = Nothing
        Me.aCheckName_Corner.TargetViewId = "Corner_DetailView"
        Me.aCheckName_Corner.ToolTip = Nothing
        Me.aCheckName_Corner.TypeOfView = Nothing
        '
        'aRemoveGLAccounts_Corner
        '
        Me.aRemoveGLAccounts_Corner.Caption = "Remove GL Accounts"
        Me.aRemoveGLAccounts_Corner.ConfirmationMessage = "Do you want to execute command ?"
        Me.aRemoveGLAccounts_Corner.Id = "aRemoveGLAccounts_Corner"
        Me.aRemoveGLAccounts_Corner.ImageName = Nothing
        Me.aRemoveGLAccounts_Corner.Shortcut = Nothing
        Me.aRemoveGLAccounts_Corner.Tag = Nothing
        Me.aRemoveGLAccounts_Corner.TargetObjectsCriteria = Nothing
        Me.aRemoveGLAccounts_Corner.TargetViewId = "Corner_DetailView"
        Me.aRemoveGLAccounts_Corner.ToolTip = Nothing
        Me.aRemoveGLAccounts_Corner.TypeOfView = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' WithEvents lets the Handles clauses on the Execute methods below attach to these actions.
    ''' All three target only Corner_DetailView and ask for confirmation before running.
    ''' </summary>
    Friend WithEvents aCreateGLAccounts_Corner As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCheckName_Corner As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRemoveGLAccounts_Corner As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' Each View.Id block switches off a fixed set of standard controllers on one view, and
    ''' OnDeactivated switches the same set back on. Only Corner_DetailView gets the save hooks.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Perform various tasks depending on the target View.
        If View.Id = "Corner_InvoiceNameParameters_ListView" Then
            ' Every switch uses the key "", so the matching SetItemValue("", True) in
            ' OnDeactivated replaces exactly this entry; a different key on either side would
            ' leave the controller off after the view closes.
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of PrintingController).Active.SetItemValue("", False)
        End If

        ' The customer name parameters list view gets the same set of switched-off controllers as
        ' the invoice name list view.
        If View.Id = "Corner_CustomerNameParameters_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of PrintingController).Active.SetItemValue("", False)
        End If

        ' Unlike the parameter views, the GL accounts list also loses DeleteObjectsViewController.
        ' In this controller, imported accounts are deleted only by aRemoveGLAccounts_Corner.
        If View.Id = "Corner_GLAccounts_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of PrintingController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)

        End If

        ' The nested GL rows list view keeps delete enabled but loses the rest of the same
        ' controller set.
        If View.Id = "GLHeader_GLRows_ListView_Accounts" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of PrintingController).Active.SetItemValue("", False)

        End If




        ' All three save variants route to one handler. Executing fires before the save itself, so
        ' the spread content is already in ExcelFile when the object space commits.
        If View.Id = "Corner_DetailView" Then
            AddHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing

        End If
    End Sub
    ''' <summary>
    ''' Restores, view by view, exactly what OnActivated switched off, and detaches the handlers
    ''' attached for the current view.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "Corner_InvoiceNameParameters_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of PrintingController).Active.SetItemValue("", True)

        End If
        If View.Id = "Corner_CustomerNameParameters_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of PrintingController).Active.SetItemValue("", True)

        End If

        If View.Id = "Corner_GLAccounts_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of PrintingController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If


        If View.Id = "GLHeader_GLRows_ListView_Accounts" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of PrintingController).Active.SetItemValue("", True)

        End If

        ' The editor is looked up again from the view, so this detaches the handler from the same
        ' grid that OnViewControlsCreated attached it to.
        If View.Id = "Corner_CustomerNameParameters_ListView" Then
            _GridListEditor = TryCast(TryCast(View, ListView).Editor, GridListEditor)
            If _GridListEditor IsNot Nothing Then
                Dim grid As GridView = _GridListEditor.GridView
                RemoveHandler grid.ShownEditor, AddressOf GridView_ShownEditor
            End If
        End If

        ' Removing the three save handlers keeps them from stacking when the detail view is
        ' activated again, which would otherwise export and store the sheet more than once per
        ' save.
        If View.Id = "Corner_DetailView" Then
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing
        End If


    End Sub
    ''' <summary>
    ''' Runs once the Excel property editor has built its control. It takes the FpSpread out of
    ''' ExcelUserControl and fills it from the stored workbook, which is written to Out.xls in the
    ''' user's temp folder and opened from there by path.
    ''' </summary>
    Private Sub ExcelControlViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim en As Object = CType(sender, ViewItem).Control
        _FpSpread = TryCast(en, ExcelUserControl).FpSpreadControl
        Dim TempOut As String = System.IO.Path.GetTempPath & "Out.xls"

        ' FileMode.Create truncates any Out.xls left by an earlier load.
        Dim streammodOut As New System.IO.FileStream(TempOut, System.IO.FileMode.Create)

        Dim _Corner As Corner
        ' In a detail view the first selected object is the Corner being shown.
        _Corner = TryCast(View.SelectedObjects(0), Corner)

        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If _Corner IsNot Nothing Then

            ' Only a Corner already stored in the database is loaded; a new one leaves the spread
            ' empty.
            If Not _XPObjectSpace.Session.IsNewObject(_Corner) Then

                _Corner.ExcelFile.SaveToStream(streammodOut)
                ' The stream is closed before OpenExcel so the written bytes are flushed and the
                ' file is not held open while the spread reads it by path.
                streammodOut.Close()

                _FpSpread.OpenExcel(TempOut)
            End If

        End If
        streammodOut.Close()

    End Sub
    ''' <summary>
    ''' Hooks the Excel editor's ControlCreated instead of touching its control directly, because
    ''' the control may not exist yet at this point. The first ExcelPropertyEditor in the layout is
    ''' the one used.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.Id = "Corner_DetailView" Then
            Dim dv As DetailView
            dv = TryCast(View, DetailView)

            If dv IsNot Nothing Then
                Dim viewItems As ViewItem

                viewItems = dv.GetItems(Of ExcelPropertyEditor)()(0)

                If viewItems IsNot Nothing Then

                    AddHandler viewItems.ControlCreated, AddressOf ExcelControlViewItem_ControlCreated
                End If
            End If

        End If


        ' Attaches the lookup pre-filter to this grid; OnDeactivated detaches it for the same view
        ' id.
        If View.Id = "Corner_CustomerNameParameters_ListView" Then
            _GridListEditor = TryCast(TryCast(View, ListView).Editor, GridListEditor)
            If _GridListEditor IsNot Nothing Then
                Dim grid As GridView = _GridListEditor.GridView
                AddHandler grid.ShownEditor, AddressOf GridView_ShownEditor
            End If
        End If


    End Sub

    ''' <summary>
    ''' When an in-place editor opens in the customer name grid, it copies the focused row's
    ''' CustomerText into the lookup's full-text filter, so the lookup list opens already narrowed
    ''' to the name taken from the sheet. ActiveEditor is read late-bound from the Object sender.
    ''' </summary>
    Public Sub GridView_ShownEditor(ByVal sender As Object, ByVal e As EventArgs)
        Dim edit As DevExpress.ExpressApp.Win.Editors.LookupEdit = sender.ActiveEditor

        ' Only a lookup that has built its own frame has a FilterController to fill; otherwise
        ' nothing is set.
        If edit.Frame IsNot Nothing Then
            edit.Frame.GetController(Of FilterController)().FullTextFilterAction.Value = _GridListEditor.GridView.GetRowCellValue(CType(_GridListEditor.GridView, ColumnView).FocusedRowHandle, "CustomerText")
        End If

    End Sub


    ''' <summary>
    ''' Exports the spread to In.xls in the temp folder, reads the file back, and stores it as a new
    ''' FileData named "Excel worksheet" in the view's own session. Each save therefore replaces
    ''' ExcelFile with a fresh FileData object, and the surrounding save commits it.
    ''' </summary>
    Public Sub SaveAction_Executing(ByVal sender As Object, ByVal e As CancelEventArgs)

        Dim TempOut As String = System.IO.Path.GetTempPath & "In.xls"

        Dim streammodOut As New System.IO.FileStream(TempOut, System.IO.FileMode.Create)

        Dim _Corner As Corner
        _Corner = TryCast(View.SelectedObjects(0), Corner)

        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If _Corner IsNot Nothing Then
            ' The export stream is closed before the file is reopened with FileMode.Open;
            ' otherwise the read would find the file still open or not fully written.
            _FpSpread.SaveExcel(streammodOut)
            streammodOut.Close()

            Dim streammodKim As New System.IO.FileStream(TempOut, System.IO.FileMode.Open)


            ' The FileData is created in the view's session, so it is committed together with the
            ' Corner by the save that triggered this handler.
            _Corner.ExcelFile = New FileData(_XPObjectSpace.Session)

            _Corner.ExcelFile.LoadFromStream("Excel worksheet", streammodKim)
            _Corner.Save()
            streammodKim.Close()

        End If
    End Sub
    ''' <summary>
    ''' Imports the sheet into GL records in a private UnitOfWork that is committed only once every
    ''' row has passed. The header row (first "T." row in column 0) locates the columns. Each row
    ''' with an invoice number starts a new GLAccounts; rows with a gross amount then add a pair of
    ''' GLRows to the latest header. Any UserFriendlyException rolls everything back.
    ''' </summary>
    Private Sub aCreateGLAccounts_Corner_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCreateGLAccounts_Corner.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' A separate UnitOfWork on the same data layer keeps the import apart from the view's
        ' unsaved edits; the Corner is reloaded into it by Oid so that all new objects reference
        ' objects of one session.
        Dim _Session As UnitOfWork = New UnitOfWork(_XPObjectSpace.Session.DataLayer)
        Dim _Corner As Corner
        _Corner = _Session.GetObjectByKey(Of Corner)((TryCast(View.SelectedObjects(0), Corner)).Oid)


        Dim _GLAccounts As GLAccounts = Nothing
        Dim _GLAccounts_Find As GLAccounts
        Dim _GLRows As GLRows
        Dim _CustomersFrom As CustomersFrom = Nothing
        Dim _CustomerParameter As CustomerNameParameters
        Dim _InvoiceParameter As InvoiceNameParameters

        Dim RowNumberI As Integer = 0
        Dim ColumnNumberJ As Integer = 0
        Dim StartedBrutto As Boolean = False
        Dim StartedString As String = "T."
        Dim _GLRowsGUID As Guid
        Dim i As Integer = 0
        Dim DateCreated As Date
        Dim VAT As VAT = Nothing

        Dim FinishSrting As String = ""
        Dim WaybillText As String = ""
        Dim KodString As String = ""
        Dim ColumnNumberDokument As Integer = 0
        Dim ColumnNumberName As Integer = 0
        Dim ColumnNumberMennyiseg As Integer = 0
        Dim ColumnNumberFM As Integer = 0
        Dim ColumnNumberDate As Integer = 0
        Dim ColumnNumberTeljesitesDate As Integer = 0
        Dim ColumnNumberEsedekessegDate As Integer = 0
        Dim ColumnNumberVAT As Integer = 0
        Dim ColumnNumberVATHUF As Integer = 0
        Dim ColumnNumberNETHUF As Integer = 0
        Dim ColumnNumberBRUTTODEV As Integer = 0
        Dim ColumnNumberBRUTTOHUF As Integer = 0
        Dim ColumnNumberNet As Integer = 0
        Dim ColumnNumberBRUTTO As Integer = 0
        Dim ColumnNumberRNR As Integer = 0
        Dim _CurrencyRate As Double
        Dim GLAccounts As New ArrayList()

        GLAccounts.Clear()

        ' Any Corner-type invoice name parameter still lacking a Controlling stops the import,
        ' because each line's credit account and Controlling come from that record.
        _InvoiceParameter = _Session.FindObject(Of InvoiceNameParameters)(CriteriaOperator.Parse("PHImportType=0 And IsNull(Controlling)"))

        If _InvoiceParameter IsNot Nothing Then
            Throw New UserFriendlyException("A művelet indítása előtt végezze el a Megnevezés paraméterek feldolgozását!")

        End If


        ' Finds the first non-empty cell in row 0. Rows whose invoice-number cell holds the same
        ' text are skipped in the main loop.
        For ColumnNumberJ = 0 To (_FpSpread.ActiveSheet.GetLastNonEmptyColumn(NonEmptyItemFlag.Data))
            If _FpSpread.ActiveSheet.Cells(0, ColumnNumberJ).Text <> "" Then
                Exit For

            End If

        Next
        FinishSrting = _FpSpread.ActiveSheet.Cells(0, ColumnNumberJ).Text.Trim

        ' RowNumberI becomes the first row whose column 0 reads exactly "T."; it stays 0 if no row
        ' does.
        For j As Integer = 0 To (_FpSpread.ActiveSheet.GetLastNonEmptyRow(NonEmptyItemFlag.Data))

            If _FpSpread.ActiveSheet.Cells(j, 0).Text = StartedString Then

                RowNumberI = j
                Exit For
            End If

        Next

        ' Maps header captions to column indexes. Where a caption appears twice, bold type tells
        ' the two columns apart.
        For j As Integer = 0 To (_FpSpread.ActiveSheet.GetLastNonEmptyColumn(NonEmptyItemFlag.Data))


            Select Case _FpSpread.ActiveSheet.Cells(RowNumberI, j).Text

                Case "Számlaszám"
                    ColumnNumberDokument = j

                Case "Megrendelő neve"
                    ColumnNumberName = j

                Case "R-Nr"
                    ColumnNumberRNR = j

                Case "Kelte"
                    ColumnNumberDate = j

                Case "Teljesítés"
                    ColumnNumberTeljesitesDate = j
                Case "Esedékes"
                    ColumnNumberEsedekessegDate = j

                Case "Mennyiség"
                    ColumnNumberMennyiseg = j

                Case "FM"
                    ColumnNumberFM = j

                Case "Áfakulcs"
                    ColumnNumberVAT = j

                Case "ÁFA"
                    ' For "ÁFA", the bold column goes to ColumnNumberVATHUF and the plain one to
                    ' ColumnNumberNETHUF. Visual Basic names are case-insensitive, so
                    ' ColumnNumberNetHUF further down is this same variable.
                    If _FpSpread.ActiveSheet.Cells(RowNumberI, j).Font.Bold Then
                        ColumnNumberVATHUF = j
                    Else
                        ColumnNumberNETHUF = j

                    End If

                Case "Nettó"
                    ' The same rule applies to "Nettó" and "Bruttó". The plain "Nettó" column,
                    ' ColumnNumberNET (the same variable as ColumnNumberNet), holds the amount of
                    ' the first GL row. The bold "Bruttó" column, ColumnNumberBruttoDEV, feeds the
                    ' currency rate.
                    If _FpSpread.ActiveSheet.Cells(RowNumberI, j).Font.Bold Then
                        ColumnNumberBRUTTOHUF = j
                    Else
                        ColumnNumberNET = j

                    End If

                Case "Bruttó"
                    If _FpSpread.ActiveSheet.Cells(RowNumberI, j).Font.Bold Then
                        ColumnNumberBruttoDEV = j
                    Else
                        ColumnNumberBRUTTO = j

                    End If

            End Select
        Next

        ' The server's time, not the client clock, supplies the date prefix of every HeaderInfo in
        ' this run.
        DateCreated = GeneralFunction.GetSQLTime(_Session)


        ' Progress is sized to the last data row, although the loop starts just below the header
        ' row.
        _WaitFormClass.Initwork(1, 1, (_FpSpread.ActiveSheet.GetLastNonEmptyRow(NonEmptyItemFlag.Data)))

        Try
        ' StartedBrutto never resets. Once the summary caption appears in the invoice-number or
        ' R-Nr column, every later row is ignored.
        For j As Integer = RowNumberI + 1 To (_FpSpread.ActiveSheet.GetLastNonEmptyRow(NonEmptyItemFlag.Data))

            VAT = Nothing

            If (_FpSpread.ActiveSheet.Cells(j, ColumnNumberDokument).Text = "SZÁMLÁK ÖSSZESÍTÉS FIZETÉSI MÓDONKÉNT" Or _FpSpread.ActiveSheet.Cells(j, ColumnNumberRNR).Text = "SZÁMLÁK ÖSSZESÍTÉS FIZETÉSI MÓDONKÉNT") Then
                StartedBrutto = True

            End If

            _WaitFormClass.DoWork()

            ' Skips repeated header rows ("T." in column 0), rows matching the row-0 text, and
            ' everything after the summary caption.
            If _FpSpread.ActiveSheet.Cells(j, 0).Text <> StartedString And _FpSpread.ActiveSheet.Cells(j, ColumnNumberDokument).Text.Trim <> FinishSrting And Not StartedBrutto Then
                ' A row with an empty invoice number creates no header, and its line items attach
                ' to the header made by the last numbered row. One invoice can therefore span
                ' several rows.
                If _FpSpread.ActiveSheet.Cells(j, ColumnNumberDokument).Text <> "" Then
                    ' Invoice numbers must be unique per CustomersFrom. An existing one aborts the
                    ' whole import, including headers already built in this run.
                    _GLAccounts_Find = _Session.FindObject(Of GLAccounts)(CriteriaOperator.Parse("DocumentNumber=? And CustomersFrom=?", _FpSpread.ActiveSheet.Cells(j, ColumnNumberDokument).Text, _Corner.CustomersFrom))

                    If _GLAccounts_Find IsNot Nothing Then
                        _Session.RollbackTransaction()
                        _WaitFormClass.FinalWork()

                        Throw New UserFriendlyException("A művelet nem végezhető el, már létezik számla ezzel a számmal: " & _GLAccounts_Find.DocumentNumber)
                    End If

                    _GLAccounts = New GLAccounts(_Session)
                    i = i + 1
                    ' HeaderInfo is the server date as yyyy-MM-dd, the run counter padded to four
                    ' digits (the seventh header gives 0007), and the invoice number, separated by
                    ' spaces.
                    _GLAccounts.HeaderInfo = Format(DateCreated.Date, "yyyy-MM-dd") & " " & Format(i, "0000") & " " & _FpSpread.ActiveSheet.Cells(j, ColumnNumberDokument).Text
                    _GLAccounts.PartnerType = ePartnerType.eReceivables

                    _GLAccounts.CustomersFrom = _Corner.CustomersFrom
                    KodString = _FpSpread.ActiveSheet.Cells(j, ColumnNumberName).Text

                    ' The customer parameter is matched on the R-Nr cell. When it names a
                    ' Customers, that customer overrides the Corner's default cash or transfer
                    ' customer on the header.
                    _CustomerParameter = _Session.FindObject(Of CustomerNameParameters)(CriteriaOperator.Parse("CustomerNumber=? And PHImportType=0", _FpSpread.ActiveSheet.Cells(j, ColumnNumberRNR).Text))
                    ' FM "KP" selects the Corner's cash customer and the InCash payment option;
                    ' any other value selects the ATM customer and InTransfer.
                    If _FpSpread.ActiveSheet.Cells(j, ColumnNumberFM).Text = "KP" Then

                        _GLAccounts.Customers = _Corner.Customers_Cash
                        If _CustomerParameter IsNot Nothing Then
                            If _CustomerParameter.Customers IsNot Nothing Then
                                _GLAccounts.Customers = _CustomerParameter.Customers
                            End If
                        End If
                        _GLAccounts.PaymentOption = _Session.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode=?", ePayMode.InCash))
                    Else
                        _GLAccounts.Customers = _Corner.Customers_ATM
                        If _CustomerParameter IsNot Nothing Then
                            If _CustomerParameter.Customers IsNot Nothing Then
                                _GLAccounts.Customers = _CustomerParameter.Customers
                            End If
                        End If
                        _GLAccounts.PaymentOption = _Session.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode=?", ePayMode.InTransfer))
                    End If


                    ' The currency is looked up by ShortName from the cell in ColumnNumberVAT; no
                    ' match aborts the import.
                    _GLAccounts.CurrencyName = _Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", _FpSpread.ActiveSheet.Cells(j, ColumnNumberVAT).Text))

                    If _GLAccounts.CurrencyName Is Nothing Then
                        _Session.RollbackTransaction()
                        _WaitFormClass.FinalWork()

                        Throw New UserFriendlyException("Nem sikerült beazonosítani az alábbi devizanemet: " & _FpSpread.ActiveSheet.Cells(j, ColumnNumberVAT).Text)
                    End If

                    ' HUF invoices use rate 1. Otherwise the rate is BruttoDEV divided by
                    ' Mennyiség: 3950 and 10 give 395, and 1000 and 3 give 333.3333 after rounding
                    ' to four places. The unrounded value stays in _CurrencyRate for the row
                    ' amounts.
                    If _GLAccounts.CurrencyName.ShortName = "HUF" Then
                        _CurrencyRate = 1
                        _GLAccounts.CurrencyRateVAT = 1
                    Else
                        _CurrencyRate = (Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberBRUTTODEV).Text) / Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberMennyiseg).Text))  'csak egy elírás miatt (MMK Ara)
                        _GLAccounts.CurrencyRateVAT = Math.Round(_CurrencyRate, 4, MidpointRounding.AwayFromZero)
                    End If
                    _GLAccounts.CurrencyRate = _GLAccounts.CurrencyRateVAT

                    ' Convert.ToDateTime parses the cell text with the current culture. A cell
                    ' that cannot be parsed throws, which the Catch below turns into closing the
                    ' wait form without any commit.
                    _GLAccounts.DateCreated = Convert.ToDateTime(_FpSpread.ActiveSheet.Cells(j, ColumnNumberDate).Text).Date
                    _GLAccounts.DateExecution = Convert.ToDateTime(_FpSpread.ActiveSheet.Cells(j, ColumnNumberTeljesitesDate).Text).Date
                    _GLAccounts.DatePayment = Convert.ToDateTime(_FpSpread.ActiveSheet.Cells(j, ColumnNumberEsedekessegDate).Text).Date
                    _GLAccounts.DocumentNumber = _FpSpread.ActiveSheet.Cells(j, ColumnNumberDokument).Text
                    _GLAccounts.ConnectInfo = _FpSpread.ActiveSheet.Cells(j, ColumnNumberDokument).Text
                    _GLAccounts.GLDocumentType = eGLDocumentType.Invoice
                    _GLAccounts.IsEditable = False
                    _GLAccounts.IsStorno = False
                    _GLAccounts.NoteHeader = "Corner"



                    _GLAccounts.ImportedOther = _Corner.Oid

                    _GLAccounts.Save()
                    GLAccounts.Add(_GLAccounts)

                End If



                'Megnevezés feltöltés


                If _FpSpread.ActiveSheet.Cells(j, ColumnNumberBRUTTO).Text <> "" Then


                    ' One GUID per sheet row ties together the two GLRows made from that row.
                    _GLRowsGUID = Guid.NewGuid()

                    ' The line's name parameter is found by the FM cell, the same key
                    ' aCheckName_Corner uses when it creates these records.
                    _InvoiceParameter = _Session.FindObject(Of InvoiceNameParameters)(CriteriaOperator.Parse("PHImportType=0 And ShortName=?", _FpSpread.ActiveSheet.Cells(j, ColumnNumberFM).Text))

                    If _InvoiceParameter Is Nothing Then
                        _Session.RollbackTransaction()
                        _WaitFormClass.FinalWork()

                        Throw New UserFriendlyException("A művelet nem végezhető el, végre kell hajtani a Megnevezés paraméterek feldolgozását!")
                    End If


                    If VAT Is Nothing Then



                        ' Rate cells "27", "25" and "18" become ShortNames with a percent sign,
                        ' and "0" becomes "ÁTHK". Any other value, for example "5", falls through
                        ' to the lookups for "5%" and then "5 %" below.
                        Select Case _FpSpread.ActiveSheet.Cells(j, ColumnNumberVAT).Text
                            Case "27"
                                WaybillText = "27%"
                            Case "25"
                                WaybillText = "25%"
                            Case "18"
                                WaybillText = "18%"
                            Case "0"
                                WaybillText = "ÁTHK"
                            Case Else
                                WaybillText = ""

                        End Select
                        VAT = _Session.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", WaybillText))

                    End If

                    If VAT Is Nothing Then
                        VAT = _Session.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", (LTrim(RTrim(_FpSpread.ActiveSheet.Cells(j, ColumnNumberVAT).Text)) & "%")))
                    End If

                    If VAT Is Nothing Then
                        VAT = _Session.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", (LTrim(RTrim(_FpSpread.ActiveSheet.Cells(j, ColumnNumberVAT).Text)) & " %")))
                    End If

                    If VAT Is Nothing Then
                        _Session.RollbackTransaction()
                        _WaitFormClass.FinalWork()

                        Throw New UserFriendlyException("Nem sikerült megtalálni az Áfa-kulcs paramétert: " & WaybillText)
                    End If

                    'Az ÁFA-t nem teszünk be sorként
                    'ÁTHK-s tétel esetén ha nulla a Brutto, akkor kihagyjuk, azaz nem teszünk be 

                    If Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberNET).Text) <> 0 Then

                        ' A zero net amount adds no rows for this sheet row. Otherwise two rows
                        ' are added, each debiting the chart of accounts that the Corner's cash or
                        ' ATM customer has for the execution year.
                        _GLRows = New GLRows(_Session)
                        If _GLAccounts.CurrencyName.ShortName = "HUF" Then
                            _GLRows.AmountHUF = Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberNET).Text)
                        Else
                            ' Foreign amounts divide the HUF cell by the unrounded rate: 3950 at
                            ' rate 395 gives AmountDEV 10; AmountHUF keeps the cell value.
                            _GLRows.AmountDEV = Math.Round(Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberNET).Text) / _CurrencyRate, 4, MidpointRounding.AwayFromZero)
                            _GLRows.AmountHUF = Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberNET).Text)
                        End If

                        ' The debit side always uses the Corner's own cash or ATM customer, even
                        ' when a customer parameter overrode the header's customer.
                        If _FpSpread.ActiveSheet.Cells(j, ColumnNumberFM).Text = "KP" Then

                            _GLRows.DebitChartOfAccounts = _Corner.Customers_Cash.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.AFA)
                        Else
                            _GLRows.DebitChartOfAccounts = _Corner.Customers_ATM.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.AFA)
                        End If

                        ' This first row credits the account of the name parameter's Controlling
                        ' and is marked Brutto.
                        _GLRows.CreditChartOfAccounts = _InvoiceParameter.Controlling.ChartOfAccounts
                        _GLRows.GLRowsGUID = _GLRowsGUID
                        _GLRows.ConnectInfo = _GLAccounts.DocumentNumber
                        _GLRows.GLHeader = _GLAccounts
                        _GLRows.Customer = _GLAccounts.Customers

                        _GLRows.PartnerType = ePartnerType.eReceivables
                        _GLRows.NoteRows = KodString
                        ' The header note is overwritten with the customer name text, replacing
                        ' the "Corner" set when the header was made.
                        _GLRows.GLHeader.NoteHeader = KodString
                        _GLRows.DateVAT = _GLAccounts.DateExecution
                        _GLRows.VAT = VAT
                        _GLRows.GLRowsTypeVAT = eGLRowsTypeVAT.Brutto
                        _GLRows.CostHolder = _Corner.CostHolder
                        _GLRows.Controlling = _InvoiceParameter.Controlling

                        _GLRows.CostPlace = Nothing
                        _GLRows.JobNumberObjects = Nothing
                        _GLRows.Save()

                        _GLAccounts.RecalculateTotal(False)

                        ' The second row takes its amount from the plain "ÁFA" column and credits
                        ' the VAT record's output account as an eNettoRow.
                        _GLRows = New GLRows(_Session)
                        If _GLAccounts.CurrencyName.ShortName = "HUF" Then
                            _GLRows.AmountHUF = Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberNetHUF).Text)
                        Else
                            _GLRows.AmountDEV = Math.Round(Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberNetHUF).Text) / _CurrencyRate, 4, MidpointRounding.AwayFromZero)
                            _GLRows.AmountHUF = Convert.ToDouble(_FpSpread.ActiveSheet.Cells(j, ColumnNumberNetHUF).Text)
                        End If

                        If _FpSpread.ActiveSheet.Cells(j, ColumnNumberFM).Text = "KP" Then

                            _GLRows.DebitChartOfAccounts = _Corner.Customers_Cash.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.AFA)
                        Else
                            _GLRows.DebitChartOfAccounts = _Corner.Customers_ATM.CustomersGLParameters.GetChartOfAccounts(_GLAccounts.DateExecution.Year, eVATMode.AFA)
                        End If

                        _GLRows.CreditChartOfAccounts = VAT.ChartOfAccountsOut
                        _GLRows.GLRowsGUID = _GLRowsGUID
                        _GLRows.ConnectInfo = _GLAccounts.DocumentNumber
                        _GLRows.GLHeader = _GLAccounts
                        _GLRows.Customer = _GLAccounts.Customers

                        _GLRows.PartnerType = ePartnerType.eReceivables
                        _GLRows.NoteRows = KodString
                        _GLRows.GLHeader.NoteHeader = KodString
                        _GLRows.DateVAT = _GLAccounts.DateExecution
                        _GLRows.VAT = VAT
                        _GLRows.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow
                        _GLRows.CostHolder = _Corner.CostHolder
                        _GLRows.Controlling = _InvoiceParameter.Controlling

                        _GLRows.CostPlace = Nothing
                        _GLRows.JobNumberObjects = Nothing

                        _GLRows.Save()
                        ' Totals are recalculated after each row is saved, so the header reflects
                        ' every row added so far.
                        _GLAccounts.RecalculateTotal(False)

                    End If

                End If

            End If
        Next
        Catch ex As Exception When Not TypeOf ex Is UserFriendlyException
            ' Only exceptions other than UserFriendlyException arrive here, because those paths
            ' already closed the wait form. On both paths the UnitOfWork is never committed, so
            ' nothing from a partial import is stored.
            _WaitFormClass.FinalWork()
            Throw
        End Try
        ' Single commit for all headers and rows of the run.
        _Session.CommitChanges()
        _WaitFormClass.FinalWork()
        ' A second progress run covers ReconfigurePCI once per created header, using the same, now
        ' committed, session.
        _WaitFormClass.Initwork(1, 1, GLAccounts.Count)

        For Each _GLAccounts In GLAccounts
            _WaitFormClass.DoWork()

            GLFunctions.ReconfigurePCI(_Session, _GLAccounts.CustomersFrom, _GLAccounts.Customers, ePartnerType.eReceivables, _GLAccounts.ConnectInfo)
        Next


        _WaitFormClass.FinalWork()
        View.Refresh()

    End Sub
    ''' <summary>
    ''' Walks the same sheet and adds a name parameter record for each FM value and each R-Nr not
    ''' yet known, so they can be completed before aCreateGLAccounts_Corner is run. Records that
    ''' already exist are left unchanged.
    ''' </summary>
    Private Sub aCheckName_Corner_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCheckName_Corner.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Works in its own UnitOfWork and commits each new record as soon as it is made.
        Dim _Session As UnitOfWork = New UnitOfWork(_XPObjectSpace.Session.DataLayer)
        Dim _InvoiceParameter As InvoiceNameParameters
        Dim _CustomerParameter As CustomerNameParameters
        Dim RowNumberI As Integer
        Dim StartedString As String = "T."
        Dim FM As String = "FM"
        Dim StartedBrutto As String = "Bruttó"
        Dim CustomerName As String = "Megrendelő neve"
        Dim Utlevel As String = "Útlevél"
        Dim RNR As String = "R-Nr"
        Dim Mennyiség As String = "Mennyiség"


        Dim ColumnNumberFM As Integer
        Dim ColumnNumberBrutto As Integer
        Dim ColumnNumberCustomerName As Integer
        Dim ColumnNumberRNR As Integer
        Dim ColumnNumberMennyiseg As Integer

        '<--------------------------------------------------------------------------------------->
        For i As Integer = 0 To (_FpSpread.ActiveSheet.GetLastNonEmptyRow(NonEmptyItemFlag.Data))
            ' Header row detection matches aCreateGLAccounts_Corner: the first "T." in column 0,
            ' or row 0 if none is found.
            If _FpSpread.ActiveSheet.Cells(i, 0).Text = StartedString Then
                RowNumberI = i
                Exit For
            End If
        Next

        For i As Integer = 0 To (_FpSpread.ActiveSheet.GetLastNonEmptyColumn(NonEmptyItemFlag.Data))
            Select Case _FpSpread.ActiveSheet.Cells(RowNumberI, i).Text

                Case FM
                    ColumnNumberFM = i
                Case StartedBrutto
                    ' Only the plain "Bruttó" column is taken, matching ColumnNumberBRUTTO in the
                    ' import.
                    If Not _FpSpread.ActiveSheet.Cells(RowNumberI, i).Font.Bold Then
                        ColumnNumberBrutto = i
                    End If

                Case CustomerName
                    ColumnNumberCustomerName = i
                Case RNR
                    ColumnNumberRNR = i
                Case Mennyiség
                    ColumnNumberMennyiseg = i
            End Select
        Next
        '<--------------------------------------------------------------------------------------->
        _WaitFormClass.Initwork(1, 1, (_FpSpread.ActiveSheet.GetLastNonEmptyRow(NonEmptyItemFlag.Data)))
        ' The loop starts at the header row itself; its captions are then excluded by the text
        ' comparisons below.
        For i As Integer = RowNumberI To _FpSpread.ActiveSheet.GetLastNonEmptyRow(NonEmptyItemFlag.Data)
            _WaitFormClass.DoWork()
            ' Any row with a gross amount needs an invoice name parameter keyed by its FM text.
            If _FpSpread.ActiveSheet.Cells(i, ColumnNumberBrutto).Text <> StartedBrutto And _
               _FpSpread.ActiveSheet.Cells(i, ColumnNumberBrutto).Text <> "" Then
                _InvoiceParameter = _Session.FindObject(Of InvoiceNameParameters)(CriteriaOperator.Parse(
                                                                                    "ShortName=? And PHImportType=0",
                                                                                    _FpSpread.ActiveSheet.Cells(i, ColumnNumberFM).Text))
                ' The lookup filters on PHImportType=0 while new records get
                ' ePHImportType.eCorner, so later rows find a record made here only when that enum
                ' member has the value 0.
                If _InvoiceParameter Is Nothing Then
                    _InvoiceParameter = New InvoiceNameParameters(_Session)
                    _InvoiceParameter.PHImportType = ePHImportType.eCorner 'Asztal Corner
                    _InvoiceParameter.ShortName = _FpSpread.ActiveSheet.Cells(i, ColumnNumberFM).Text
                    ' A failed commit is rethrown after the wait form is closed.
                    Try
                        _InvoiceParameter.Save()
                        ' Committing at once stores the new record in the database, where
                        ' FindObject looks by default, so a repeated FM value on a later row does
                        ' not create a second record.
                        _Session.CommitChanges()
                    Catch
                        _WaitFormClass.FinalWork()
                        Throw
                    End Try
                End If
            End If
            ' Customer rows need a name that is neither the "Megrendelő neve" caption nor
            ' "Útlevél", plus a non-empty Mennyiség cell.
            If _FpSpread.ActiveSheet.Cells(i, ColumnNumberCustomerName).Text <> CustomerName And
               _FpSpread.ActiveSheet.Cells(i, ColumnNumberCustomerName).Text <> Utlevel And
               _FpSpread.ActiveSheet.Cells(i, ColumnNumberCustomerName).Text <> "" And
               _FpSpread.ActiveSheet.Cells(i, ColumnNumberMennyiseg).Text <> "" Then
                _CustomerParameter = _Session.FindObject(Of CustomerNameParameters)(CriteriaOperator.Parse(
                                                                                    "CustomerNumber=? And PHImportType=0",
                                                                                    _FpSpread.ActiveSheet.Cells(i, ColumnNumberRNR).Text))
                ' Customer parameters are keyed by R-Nr. When several rows share one, the
                ' CustomerText of the first such row is kept.
                If _CustomerParameter Is Nothing Then
                    _CustomerParameter = New CustomerNameParameters(_Session)
                    _CustomerParameter.PHImportType = ePHImportType.eCorner
                    _CustomerParameter.CustomerText = _FpSpread.ActiveSheet.Cells(i, ColumnNumberCustomerName).Text
                    _CustomerParameter.CustomerNumber = _FpSpread.ActiveSheet.Cells(i, ColumnNumberRNR).Text
                    Try
                        _CustomerParameter.Save()
                        _Session.CommitChanges()
                    Catch
                        _WaitFormClass.FinalWork()
                        Throw
                    End Try
                End If
            End If
        Next
        _WaitFormClass.FinalWork()
        View.Refresh()
    End Sub

    ''' <summary>
    ''' Deletes every GLAccounts whose ImportedOther equals this Corner's Oid, which the import sets
    ''' on each header it creates.
    ''' </summary>
    Private Sub aRemoveGLAccounts_Corner_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRemoveGLAccounts_Corner.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _Session As UnitOfWork = New UnitOfWork(_XPObjectSpace.Session.DataLayer)
        Dim _Corner As Corner
        _Corner = TryCast(View.SelectedObjects(0), Corner)
        ' The Corner is taken from the view, but only its Oid is used, so the collection loads in
        ' the new UnitOfWork.
        Dim _GLAccounts As XPCollection(Of GLAccounts) = New XPCollection(Of GLAccounts)(_Session, CriteriaOperator.Parse("ImportedOther=?", _Corner.Oid))
        _Session.Delete(_GLAccounts)

        ' Deletion is committed in one step; if the commit fails, nothing is removed.
        _Session.CommitChanges()
        ' Refreshing through RefreshController reloads the view from the database so the deletions
        ' show up.
        Frame.GetController(Of RefreshController).RefreshAction.DoExecute()

    End Sub

End Class
