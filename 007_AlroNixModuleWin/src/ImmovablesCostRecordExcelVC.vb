' Runs a spreadsheet editor for ImmovablesCostRecordExcel objects. The detail view's FarPoint
' spread is loaded from the object's stored ExcelFile and laid out with one row per linked
' immovable and one five-column block per cost record group. It is then filled from the database,
' from an imported Excel file or from a unit-price popup, and finally written out as
' ImmovablesCostRecordEvents. The insert, import, unit-price and finalize actions and the save
' handler all share the _FpSpread field, which is set only when the Excel editor control is
' created. Import, unit-price and finalize find their columns through hidden Oid header cells that
' aInsertCostRecords writes, so that action has to lay out the sheet first. Every save command
' first serializes the spread back into ExcelFile through a temporary XML file.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports FarPoint.Win.Spread
Imports System
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Win.Controls
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports System.IO
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Every action is bound to ImmovablesCostRecordExcel_DetailView by TargetViewId, while the
''' activation hooks below also check the list view id.
''' </summary>
Public Class ImmovablesCostRecordExcelVC
  Inherits ViewController

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer
  ''' <summary>
  ''' Resets and rebuilds the whole sheet layout from the database; import, unit price and finalize
  ''' rely on the hidden Oid headers it writes.
  ''' </summary>
  Friend WithEvents aInsertCostRecords As DevExpress.ExpressApp.Actions.SimpleAction
  ''' <summary>
  ''' Converts the sheet's readings and prices into ImmovablesCostRecordEvents and commits them,
  ''' then disables the spread.
  ''' </summary>
  Friend WithEvents aFinalizeCostRecords As DevExpress.ExpressApp.Actions.SimpleAction
  ''' <summary>
  ''' Copies current readings from a user-chosen Excel file into the sheet without saving anything.
  ''' </summary>
  Friend WithEvents aImportCostRecords As DevExpress.ExpressApp.Actions.SimpleAction
  ''' <summary>
  ''' Bulk-creates ImmovablesCostRecord rows from a worksheet; OnActivated hides it on the detail
  ''' view.
  ''' </summary>
  Friend WithEvents aTempLikor As DevExpress.ExpressApp.Actions.SimpleAction
  ''' <summary>
  ''' Asks for a group and a unit price in a popup and writes that price down the group's price
  ''' column.
  ''' </summary>
  Friend WithEvents aSetUnitPrice As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  ''' <summary>
  ''' Spread of the current detail view, captured in ExcelControlViewItem_ControlCreated; it is
  ''' Nothing until that event fires and is read by the save handler and by every action except
  ''' aTempLikor.
  ''' </summary>
  Private _FpSpread As FarPoint.Win.Spread.FpSpread
  ''' <summary>
  ''' Progress window shared by the import and finalize loops; each use calls Initwork with a step
  ''' count, DoWork per step and FinalWork at the end.
  ''' </summary>
  Private _WaitFormClass As New WaitFormClass

  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Sub New(ByVal Container As System.ComponentModel.IContainer)
    ' The parameterless constructor runs first, so the actions are created and registered before
    ' the controller joins the container.
    Me.New()

    'Required for Windows.Forms Class Composition Designer support
    Container.Add(Me)
  End Sub

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' All designer-created actions were added to components, so disposing components releases
    ' them.
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'NOTE: The following procedure is required by the Component Designer
  'It can be modified using the Component Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.aInsertCostRecords = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aFinalizeCostRecords = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aImportCostRecords = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aTempLikor = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aSetUnitPrice = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    '
    'aInsertCostRecords
    '
    Me.aInsertCostRecords.Caption = "aInsert Cost Records"
    Me.aInsertCostRecords.ConfirmationMessage = "Do you want to execute ?"
    Me.aInsertCostRecords.Id = "aInsertCostRecords"
    Me.aInsertCostRecords.ImageName = Nothing
    Me.aInsertCostRecords.Shortcut = Nothing
    Me.aInsertCostRecords.Tag = Nothing
    Me.aInsertCostRecords.TargetObjectsCriteria = Nothing
    Me.aInsertCostRecords.TargetViewId = "ImmovablesCostRecordExcel_DetailView"
    Me.aInsertCostRecords.ToolTip = Nothing
    Me.aInsertCostRecords.TypeOfView = Nothing
    '
    'aFinalizeCostRecords
    '
    Me.aFinalizeCostRecords.Caption = "aFinalize Cost Records"
    Me.aFinalizeCostRecords.Category = "Save"
    Me.aFinalizeCostRecords.ConfirmationMessage = "Do you want to execute ?"
    Me.aFinalizeCostRecords.Id = "aFinalizeCostRecords"
    Me.aFinalizeCostRecords.ImageName = "disk_red"
    Me.aFinalizeCostRecords.Shortcut = Nothing
    Me.aFinalizeCostRecords.Tag = Nothing
    Me.aFinalizeCostRecords.TargetObjectsCriteria = Nothing
    Me.aFinalizeCostRecords.TargetViewId = "ImmovablesCostRecordExcel_DetailView"
    Me.aFinalizeCostRecords.ToolTip = Nothing
    Me.aFinalizeCostRecords.TypeOfView = Nothing
    '
    'aImportCostRecords
    '
    Me.aImportCostRecords.Caption = "aImport Cost Records"
    Me.aImportCostRecords.ConfirmationMessage = "Do you want to execute ?"
    Me.aImportCostRecords.Id = "aImportCostRecords"
    Me.aImportCostRecords.ImageName = Nothing
    Me.aImportCostRecords.Shortcut = Nothing
    Me.aImportCostRecords.Tag = Nothing
    Me.aImportCostRecords.TargetObjectsCriteria = Nothing
    Me.aImportCostRecords.TargetViewId = "ImmovablesCostRecordExcel_DetailView"
    Me.aImportCostRecords.ToolTip = Nothing
    Me.aImportCostRecords.TypeOfView = Nothing
    '
    'aTempLikor
    '
    Me.aTempLikor.Caption = "TEMP Import"
    Me.aTempLikor.ConfirmationMessage = Nothing
    Me.aTempLikor.Id = "aTempLikor"
    Me.aTempLikor.ImageName = Nothing
    Me.aTempLikor.Shortcut = Nothing
    Me.aTempLikor.Tag = Nothing
    Me.aTempLikor.TargetObjectsCriteria = Nothing
    Me.aTempLikor.TargetViewId = "ImmovablesCostRecordExcel_DetailView"
    Me.aTempLikor.ToolTip = Nothing
    Me.aTempLikor.TypeOfView = Nothing
    '
    'aSetUnitPrice
    '
    Me.aSetUnitPrice.AcceptButtonCaption = Nothing
    Me.aSetUnitPrice.CancelButtonCaption = Nothing
    Me.aSetUnitPrice.Caption = "aSet Unit Price"
    Me.aSetUnitPrice.Category = "View"
    Me.aSetUnitPrice.ConfirmationMessage = Nothing
    Me.aSetUnitPrice.Id = "aSetUnitPrice"
    Me.aSetUnitPrice.ImageName = Nothing
    Me.aSetUnitPrice.Shortcut = Nothing
    Me.aSetUnitPrice.Tag = Nothing
    Me.aSetUnitPrice.TargetObjectsCriteria = Nothing
    Me.aSetUnitPrice.TargetViewId = "ImmovablesCostRecordExcel_DetailView"
    Me.aSetUnitPrice.ToolTip = Nothing
    Me.aSetUnitPrice.TypeOfView = Nothing

  End Sub

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    ' The actions must exist before RegisterActions hands them to the framework, which is why
    ' InitializeComponent runs first.
    RegisterActions(components)
  End Sub

#Region "Overrides"
  Protected Overrides Sub OnActivated()
    MyBase.OnActivated()
    If Me.View.Id = "ImmovablesCostRecordExcel_ListView" Then
      Dim _object As ImmovablesCostRecordExcel = DirectCast(Me.View.ObjectSpace, XPObjectSpace).FindObject(Of ImmovablesCostRecordExcel)(CriteriaOperator.Parse("IsEditable=?", True))
    End If

    ' All three save commands share one handler, so the sheet is written into ExcelFile before any
    ' kind of save proceeds.
    If Me.View.Id = "ImmovablesCostRecordExcel_DetailView" Then
      AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
      AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
      AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing

      ' The key "" is also the key used for every other Active toggle in this class; setting it
      ' False hides aTempLikor while this detail view is shown.
      Frame.GetController(Of ImmovablesCostRecordExcelVC).aTempLikor.Active.SetItemValue("", False)

      ' If any ImmovablesCostRecordExcel in the object space has IsEditable true, creating another
      ' is blocked; OnDeactivated turns New back on with the same key.
      Dim _object As ImmovablesCostRecordExcel = DirectCast(Me.View.ObjectSpace, XPObjectSpace).FindObject(Of ImmovablesCostRecordExcel)(CriteriaOperator.Parse("IsEditable=?", True))
      If _object IsNot Nothing Then
        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
      End If

    End If
  End Sub


  Protected Overrides Sub OnDeactivated()
    MyBase.OnDeactivated()
    If Me.View.Id = "ImmovablesCostRecordExcel_DetailView" Then
      ' Removal must use the same delegates that OnActivated added, otherwise a reused frame would
      ' call SaveAction_Executing once for every earlier activation.
      RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
      RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
      RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing
      ' New is re-enabled whether or not OnActivated had disabled it.
      Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)

    End If
    If Me.View.Id = "ImmovablesCostRecordExcel_ListView" Then
      Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
    End If
  End Sub
#End Region
#Region "Eseményvezérelt Metódusok"
  Protected Overrides Sub OnViewControlsCreated()
    MyBase.OnViewControlsCreated()
    If Me.View.Id = "ImmovablesCostRecordExcel_DetailView" Then
      ' Takes the first ExcelPropertyEditor item of the detail view; its control does not exist
      ' yet, so the handler below picks up the spread when it is created.
      Dim _excelpropertyeditor As ViewItem = TryCast(View, DetailView).GetItems(Of ExcelPropertyEditor)()(0)
      If _excelpropertyeditor IsNot Nothing Then
        AddHandler _excelpropertyeditor.ControlCreated, AddressOf Me.ExcelControlViewItem_ControlCreated
      End If
    End If
  End Sub

  ''' <summary>
  ''' Captures the spread into _FpSpread and loads the stored workbook into it. The workbook goes
  ''' through OutSpread.xml in the temp folder because FileData writes to a stream while the spread
  ''' is opened from a file path. For an unsaved object, or one without ExcelFile, the spread keeps
  ''' the content it was created with.
  ''' </summary>
  Private Sub ExcelControlViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
    Dim _excelControlViewItem As Object = DirectCast(sender, ViewItem).Control
    _FpSpread = (TryCast(_excelControlViewItem, ExcelUserControl)).FpSpreadControl
    If _FpSpread Is Nothing Then
      Return
    End If
    _FpSpread.EditModeReplace = True

    Dim _file As String = System.IO.Path.GetTempPath + "OutSpread.xml"
    ' FileMode.Create truncates any earlier copy, so content left by a previous view cannot reach
    ' the spread.
    Dim stream As FileStream = New FileStream(_file, FileMode.Create)
    Dim _object As ImmovablesCostRecordExcel = TryCast(View.SelectedObjects(0), ImmovablesCostRecordExcel)
    Dim _currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

    ' A new object has nothing persisted yet, so nothing is loaded.
    If _currentObjectSpace.Session.IsNewObject(_object) Then
      stream.Close()
      Return
    Else
      If _object IsNot Nothing Then
        If _object.ExcelFile IsNot Nothing Then
          ' The stream is closed before Open so the file is complete and no longer held when the
          ' spread reads it.
          _object.ExcelFile.SaveToStream(stream)
          stream.Close()
          _FpSpread.Open(_file)
        End If
      End If
    End If
    stream.Close()
  End Sub

  ''' <summary>
  ''' Runs before the framework's Save, Save and Close, and Save and New logic. It writes the spread
  ''' to InSpread.xml, reads the file back into a newly created FileData and assigns that to
  ''' ExcelFile, so each save replaces the FileData reference instead of rewriting the existing one.
  ''' Nothing is stored when the spread was never captured or no object is selected.
  ''' </summary>
  Sub SaveAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Dim savedExcel As String = System.IO.Path.GetTempPath + "InSpread.xml"
    Dim stream As FileStream = New FileStream(savedExcel, FileMode.Create)
    Dim _object As ImmovablesCostRecordExcel = TryCast(View.SelectedObjects(0), ImmovablesCostRecordExcel)
    Dim _currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

    If _object IsNot Nothing Then
      If _FpSpread IsNot Nothing Then
        _FpSpread.Save(stream, False)
        stream.Close()
        Dim newStream As FileStream = New FileStream(savedExcel, FileMode.Open)
        ' Because the FileData is created in the object's own session, it joins the same
        ' transaction that the save action commits.
        _object.ExcelFile = New DevExpress.Persistent.BaseImpl.FileData(_currentObjectSpace.Session)
        _object.ExcelFile.LoadFromStream("Excel worksheet", newStream)
        _object.Save()
        newStream.Close()
      End If
    End If
    stream.Close()
  End Sub

#End Region

 
#Region "Egyéb Föggvények"
  ''' <summary>
  ''' Rebuilds the sheet from the selected ImmovablesCostRecordExcel. Rows are its linked
  ''' immovables. Columns come in five-wide blocks, one per ImmovablesCostRecordGroup under each
  ''' main group marked IsUseInExcel that has groups. In a block starting at column j, finalize
  ''' reads offsets 0 to 4 as previous reading, current reading, difference, unit price and value.
  ''' Unit prices entered earlier are carried over by cell position from a snapshot taken before
  ''' Reset.
  ''' </summary>
  Private Sub aInsertCostRecords_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aInsertCostRecords.Execute
    Dim _objectspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim _sort As New SortProperty("Immovables.UniqueObjects.Name", DevExpress.Xpo.DB.SortingDirection.Ascending)
    Dim _sortSID As New SortProperty("ShortName", DevExpress.Xpo.DB.SortingDirection.Ascending)
    Dim _sortMainGroup As New SortProperty("ImmovablesCostRecordMainGroup.GroupName", DevExpress.Xpo.DB.SortingDirection.Ascending)
    Dim _object As ImmovablesCostRecordExcel = TryCast(View.SelectedObjects(0), ImmovablesCostRecordExcel)

    ' These sortings set the row order (by immovable name) and the order in which main-group
    ' blocks are collected (by group name).
    _object.ImmovablesCostRecordExcelImmovables.Sorting.Add(_sort)
    _object.ImmovablesCostRecordExcelMainGroup.Sorting.Add(_sortMainGroup)

    ' The criteria 1=2 matches nothing, which gives empty collections that are then filled by
    ' hand.
    Dim _collectionCostRecordGroup As XPCollection = _objectspace.CreateCollection(GetType(ImmovablesCostRecordGroup), CriteriaOperator.Parse("1=2"))
    Dim _collectionCostRecordMainGroup As XPCollection = _objectspace.CreateCollection(GetType(ImmovablesCostRecordMainGroup), CriteriaOperator.Parse("1=2"))

    For Each item As ImmovablesCostRecordExcelMainGroup In _object.ImmovablesCostRecordExcelMainGroup
      If item.IsUseInExcel = True Then
        ' Main groups without groups are skipped entirely, so they get no header and no columns.
        If item.ImmovablesCostRecordMainGroup.ImmovablesCostRecordGroup.Count > 0 Then
          _collectionCostRecordMainGroup.Add(item.ImmovablesCostRecordMainGroup)
          For Each item1 As ImmovablesCostRecordGroup In item.ImmovablesCostRecordMainGroup.ImmovablesCostRecordGroup
            _collectionCostRecordGroup.Add(item1)
          Next
        End If
      End If
    Next

    ' Only the Count of this collection is used below, to size the sheet; the per-main-group loop
    ' queries and sorts its groups again.
    _collectionCostRecordGroup.Sorting.Add(_sortSID)


    Dim _columnCounter As Short = 0
    Dim _rowHeaderLabelSave As New ArrayList
    Dim _grayERTEK As Color = ColorTranslator.FromHtml("&Hfff0f0f0")

    Dim _saveFarPointSpreadObject As Double = 0


    ' The current sheet is saved and reopened in a separate control because Reset wipes every
    ' value. Column j+3 of each row is later copied back from the same position, so a price
    ' survives only if its immovable and group land on the same row and column as before.
    _FpSpread.Save(System.IO.Path.GetTempPath() & "SaveSp.xml", False)
    Dim _savedFpSpread As New FpSpread
    _savedFpSpread.Open(System.IO.Path.GetTempPath() & "SaveSp.xml")

    _FpSpread.Reset()
    _FpSpread.EditModeReplace = True
    ' Header rows: 0 spanning title, 1 main group names, 2 hidden group Oids, 3 group ShortNames,
    ' 4 column captions. Row-header columns: 0 spanning title, 1 hidden immovable Oid, 2 immovable
    ' name.
    _FpSpread.ActiveSheet.ColumnHeader.RowCount = 5
    _FpSpread.ActiveSheet.RowHeader.ColumnCount = 3
    ' Example: main group A with two groups and main group B with one group give 15 columns.
    _FpSpread.ActiveSheet.ColumnCount = (5 * _collectionCostRecordGroup.Count)
    _FpSpread.ActiveSheet.RowCount = _object.ImmovablesCostRecordExcelImmovables.Count

    _FpSpread.ActiveSheet.AddColumnHeaderSpanCell(0, 0, 1, 5 * _collectionCostRecordGroup.Count)
    _FpSpread.ActiveSheet.ColumnHeader.Cells(0, 0).Text = "Leolvasások"

    Dim _mainGroupCount As Short = 0
    Dim _groupCount As Short = 0
    ' _mainGroupCount is the first column of the current main group's block and _groupCount is the
    ' current group's offset inside it. With A holding two groups and B one, A spans columns 0 to
    ' 9 with groups starting at 0 and 5, and B's group starts at 10.
    For Each _mainGroup As ImmovablesCostRecordMainGroup In _collectionCostRecordMainGroup
      ' Each main group's groups are fetched again by Oid, so each block can be sorted by
      ' ShortName on its own.
      Dim _subcollectionCostRecordGroup As XPCollection = _objectspace.CreateCollection(GetType(ImmovablesCostRecordGroup), CriteriaOperator.Parse("ImmovablesCostRecordMainGroup.Oid=?", _mainGroup.Oid))

      _FpSpread.ActiveSheet.AddColumnHeaderSpanCell(1, _mainGroupCount, 1, _subcollectionCostRecordGroup.Count * 5)
      _FpSpread.ActiveSheet.ColumnHeader.Cells(1, _mainGroupCount).Text = _mainGroup.GroupName
      _subcollectionCostRecordGroup.Sorting.Add(_sortSID)

      For Each item As ImmovablesCostRecordGroup In _subcollectionCostRecordGroup

        _FpSpread.ActiveSheet.AddColumnHeaderSpanCell(2, _mainGroupCount + _groupCount, 1, 5)
        ' The group Oid in hidden header row 2 is the key every later action uses to recognise a
        ' block; only the first column of a block carries it, so the other columns read as empty.
        _FpSpread.ActiveSheet.ColumnHeader.Cells(2, _mainGroupCount + _groupCount).Text = item.Oid.ToString
        _FpSpread.ActiveSheet.ColumnHeader.Rows(2).Visible = False


        _FpSpread.ActiveSheet.AddColumnHeaderSpanCell(3, _mainGroupCount + _groupCount, 1, 5)
        _FpSpread.ActiveSheet.ColumnHeader.Cells(3, _mainGroupCount + _groupCount).Text = item.ShortName

        _FpSpread.ActiveSheet.ColumnHeader.Cells(4, _mainGroupCount + _groupCount).Text = "Elõzõ"
        _FpSpread.ActiveSheet.ColumnHeader.Cells(4, _mainGroupCount + _groupCount + 1).Text = "Aktuális"
        _FpSpread.ActiveSheet.ColumnHeader.Cells(4, _mainGroupCount + _groupCount + 2).Text = "Különbség"
        _FpSpread.ActiveSheet.ColumnHeader.Cells(4, _mainGroupCount + _groupCount + 3).Text = "Egységár"
        _FpSpread.ActiveSheet.ColumnHeader.Cells(4, _mainGroupCount + _groupCount + 4).Text = "Érték"

        ' Kiírásra groups keep only their unit price and value columns visible; the previous,
        ' current and difference columns are hidden.
        If item.CostRecordBaseMode = eCostRecordBaseMode.Kiírásra Then
          _FpSpread.ActiveSheet.Columns(_mainGroupCount + _groupCount).Visible = False
          _FpSpread.ActiveSheet.Columns(_mainGroupCount + _groupCount + 1).Visible = False
          _FpSpread.ActiveSheet.Columns(_mainGroupCount + _groupCount + 2).Visible = False


        End If

        _groupCount += 5



      Next

      _groupCount = 0


      _mainGroupCount = _mainGroupCount + _subcollectionCostRecordGroup.Count * 5

    Next

    _FpSpread.ActiveSheet.AddRowHeaderSpanCell(0, 0, _object.ImmovablesCostRecordExcelImmovables.Count, 1)
    _FpSpread.ActiveSheet.RowHeader.Cells(0, 0).Column.Width = 60
    _FpSpread.ActiveSheet.RowHeader.Cells(0, 0).Text = "Ingatlanok"

    ' _columnCounter is used as the row index here.
    For Each item As ImmovablesCostRecordExcelImmovables In _object.ImmovablesCostRecordExcelImmovables
      Dim _immovable As Immovables = item.Immovables

      _FpSpread.ActiveSheet.RowHeader.Cells(_columnCounter, 2).Column.Width = 100
      _FpSpread.ActiveSheet.RowHeader.Cells(_columnCounter, 2).Row.Height = 30
      ' This hidden Oid is what aImportCostRecords matches rows by.
      _FpSpread.ActiveSheet.RowHeader.Cells(_columnCounter, 1).Text = _immovable.Oid.ToString
      _FpSpread.ActiveSheet.RowHeader.Columns(1).Visible = False

      _FpSpread.ActiveSheet.RowHeader.Cells(_columnCounter, 2).Text = _immovable.UniqueObjects.Name
      _columnCounter += 1
    Next

    ' Rows are matched back to Immovables by their displayed name, not by the hidden Oid; a row
    ' whose name finds no immovable stays blank.
    For i As Short = 0 To _object.ImmovablesCostRecordExcelImmovables.Count - 1
      Dim _immovable As Immovables = _objectspace.FindObject(Of Immovables)(CriteriaOperator.Parse("UniqueObjects.Name=?", _FpSpread.ActiveSheet.RowHeader.Cells(i, 2).Text))
      If _immovable IsNot Nothing Then

        ' Stepping by 5 visits only block starts, and a start whose hidden Oid cell is empty is
        ' skipped.
        For j As Integer = 0 To _FpSpread.ActiveSheet.ColumnCount - 1 Step +5

          Dim _sid As String = _FpSpread.ActiveSheet.ColumnHeader.Cells(2, j).Text
          If _sid = "" Then
            Continue For
          Else
            Dim _immovableCostRecordGroupFor As ImmovablesCostRecordGroup = _objectspace.FindObject(Of ImmovablesCostRecordGroup)(CriteriaOperator.Parse("Oid=?", _sid))

            Dim _NumberCellType1 As New FarPoint.Win.Spread.CellType.NumberCellType()
            ' Number cells use the Hungarian culture's separators and the group's DecimalPlace;
            ' one cell type instance is shared by all cells of this block in this row.
            Dim _nfi As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("hu-HU", False).NumberFormat
            _NumberCellType1.DecimalSeparator = _nfi.NumberDecimalSeparator
            _NumberCellType1.Separator = _nfi.NumberGroupSeparator
            _NumberCellType1.DecimalPlaces = _immovableCostRecordGroupFor.DecimalPlace
            _NumberCellType1.NegativeRed = True

            Select Case _immovableCostRecordGroupFor.CostRecordBaseMode

              Case eCostRecordBaseMode.Kiírásra
                Select Case _immovableCostRecordGroupFor.eCostRecordMode
                  Case eCostRecordMode.Egy_Soros
                    _FpSpread.ActiveSheet.Cells(i, j + 1).CellType = _NumberCellType1
                    _FpSpread.ActiveSheet.Cells(i, j + 2).CellType = _NumberCellType1
                    _FpSpread.ActiveSheet.Cells(i, j + 3).CellType = _NumberCellType1
                    ' The unit price comes from the snapshot. The value formula is built from the
                    ' price cell alone, so in this mode the value equals the unit price.
                    _FpSpread.ActiveSheet.Cells(i, j + 3).Value = _savedFpSpread.ActiveSheet.Cells(i, j + 3).Value

                    _FpSpread.ActiveSheet.Cells(i, j + 3).BackColor = _grayERTEK

                    _FpSpread.ActiveSheet.Cells(i, j + 4).CellType = _NumberCellType1
                    _FpSpread.ActiveSheet.Cells(i, j + 4).Formula = _FpSpread.ActiveSheet.Cells(i, j + 3).ToString
                    _FpSpread.ActiveSheet.Cells(i, j + 4).Locked = True
                    _FpSpread.ActiveSheet.Cells(i, j + 4).TabStop = False

                  ' The quantity is fixed per immovable: net area for the apartment, container,
                  ' garage and office types, 1 for FogyasztoiMero and 0 for any other type.
                  ' Example: an area of 52.5 with a unit price of 300 gives a locked value of
                  ' 15750.
                  Case eCostRecordMode.Ertek_Kiolvasos_Erteke
                    Dim _NumberAlapterulet As Double = 0

                    Select Case _immovable.ImmovablesTypes
                      Case eImmovablesTypes.eApartment
                        _NumberAlapterulet = TryCast(_immovable, Apartments).AreaNettoForCostRecord

                      Case eImmovablesTypes.raktar
                        _NumberAlapterulet = TryCast(_immovable, Container).AreaNettoForCostRecord

                      Case eImmovablesTypes.eGarage
                        _NumberAlapterulet = TryCast(_immovable, Garages).AreaNettoForCostRecord

                      Case eImmovablesTypes.eOffice
                        _NumberAlapterulet = TryCast(_immovable, Offices).AreaNettoForCostRecord
                      Case eImmovablesTypes.FogyasztoiMero
                        _NumberAlapterulet = 1
                    End Select

                    _FpSpread.ActiveSheet.Cells(i, j + 1).Value = _NumberAlapterulet
                    _FpSpread.ActiveSheet.Cells(i, j + 1).CellType = _NumberCellType1
                    _FpSpread.ActiveSheet.Cells(i, j + 2).CellType = _NumberCellType1
                    _FpSpread.ActiveSheet.Cells(i, j + 3).CellType = _NumberCellType1
                    _FpSpread.ActiveSheet.Cells(i, j + 3).Value = _savedFpSpread.ActiveSheet.Cells(i, j + 3).Value

                    _FpSpread.ActiveSheet.Cells(i, j + 3).BackColor = _grayERTEK

                    _FpSpread.ActiveSheet.Cells(i, j + 4).CellType = _NumberCellType1
                    _FpSpread.ActiveSheet.Cells(i, j + 4).Formula = _FpSpread.ActiveSheet.Cells(i, j + 1).ToString + "*" + _FpSpread.ActiveSheet.Cells(i, j + 3).ToString
                    _FpSpread.ActiveSheet.Cells(i, j + 4).Locked = True
                    _FpSpread.ActiveSheet.Cells(i, j + 4).TabStop = False

                  ' Havi blocks get no cell setup in either base mode.
                  Case eCostRecordMode.Havi

                End Select
              ' Readings are tracked per ImmovablesCostRecord. Without one for this group and
              ' immovable, the block stays empty for that row.
              Case eCostRecordBaseMode.Beállításokban
                Select Case _immovableCostRecordGroupFor.eCostRecordMode
                  Case eCostRecordMode.Egy_Soros
                    Dim _costRecord As ImmovablesCostRecord = _objectspace.FindObject(Of ImmovablesCostRecord)(CriteriaOperator.Parse("ImmovablesCostRecordGroup=? AND Immovables=?", _immovableCostRecordGroupFor, _immovable))
                    If _costRecord IsNot Nothing Then
                      If _costRecord.ImmovablesCostRecordEvents.Count > 0 Then
                        Dim _costRecordEvents As ImmovablesCostRecordEvents = Nothing

                        ' Sorting by ReadDate in descending order makes index 0 the latest event.
                        Dim _sortProp As New DevExpress.Xpo.SortProperty("ReadDate", DevExpress.Xpo.DB.SortingDirection.Descending)
                        _costRecord.ImmovablesCostRecordEvents.Sorting.Add(_sortProp)

                        _costRecordEvents = _costRecord.ImmovablesCostRecordEvents(0)
                        ' If the latest event IsReader, its value is shown as the current reading
                        ' and its Oid goes into the current cell's Tag, so aFinalizeCostRecords
                        ' deletes and replaces that event. Otherwise its value becomes the
                        ' previous reading, and the current reading starts at 0 and is shaded.
                        If _costRecordEvents.IsReader = True Then

                          _FpSpread.ActiveSheet.Cells(i, j).Value = 0
                          _FpSpread.ActiveSheet.Cells(i, j).Tag = _costRecordEvents.ImmovablesCostRecord.Oid.ToString
                          _FpSpread.ActiveSheet.Cells(i, j + 1).Value = _costRecordEvents.ReadedValue
                          _FpSpread.ActiveSheet.Cells(i, j + 1).Tag = _costRecordEvents.Oid.ToString
                          _FpSpread.ActiveSheet.Cells(i, j + 1).CellType = _NumberCellType1
                        Else
                          _FpSpread.ActiveSheet.Cells(i, j).Value = _costRecordEvents.ReadedValue
                          _FpSpread.ActiveSheet.Cells(i, j).Tag = _costRecordEvents.ImmovablesCostRecord.Oid.ToString
                          _FpSpread.ActiveSheet.Cells(i, j + 1).Value = 0
                          _FpSpread.ActiveSheet.Cells(i, j + 1).CellType = _NumberCellType1
                          _FpSpread.ActiveSheet.Cells(i, j + 1).BackColor = _grayERTEK

                        End If
                      Else
                        ' With no history yet, the previous reading is 0 and the cost record Oid
                        ' is tagged on the previous cell.
                        _FpSpread.ActiveSheet.Cells(i, j).Value = 0
                        _FpSpread.ActiveSheet.Cells(i, j).Tag = _costRecord.Oid.ToString
                      End If

                      ' The previous reading is locked and skipped by Tab, which leaves the
                      ' current reading and the unit price for typing.
                      _FpSpread.ActiveSheet.Cells(i, j).Locked = True
                      _FpSpread.ActiveSheet.Cells(i, j).TabStop = False

                      _FpSpread.ActiveSheet.Cells(i, j).CellType = _NumberCellType1
                      _FpSpread.ActiveSheet.Cells(i, j + 1).CellType = _NumberCellType1
                      _FpSpread.ActiveSheet.Cells(i, j + 2).CellType = _NumberCellType1

                      ' Example: a previous reading of 120 and a current reading of 150 give a
                      ' difference of 30; with a unit price of 12, the value column below computes
                      ' 360.
                      _FpSpread.ActiveSheet.Cells(i, j + 2).Formula = _FpSpread.ActiveSheet.Cells(i, j + 1).ToString + "-" + _FpSpread.ActiveSheet.Cells(i, j).ToString
                      _FpSpread.ActiveSheet.Cells(i, j + 2).Locked = True
                      _FpSpread.ActiveSheet.Cells(i, j + 2).TabStop = False

                      _FpSpread.ActiveSheet.Cells(i, j + 3).Value = _savedFpSpread.ActiveSheet.Cells(i, j + 3).Value
                      _FpSpread.ActiveSheet.Cells(i, j + 4).CellType = _NumberCellType1
                      _FpSpread.ActiveSheet.Cells(i, j + 4).Formula = _FpSpread.ActiveSheet.Cells(i, j + 3).ToString + "*" + _FpSpread.ActiveSheet.Cells(i, j + 2).ToString
                      _FpSpread.ActiveSheet.Cells(i, j + 4).Locked = True
                      _FpSpread.ActiveSheet.Cells(i, j + 4).TabStop = False
                    End If

                  Case eCostRecordMode.Ertek_Kiolvasos_Erteke
                    MsgBox("---===>>> W T F <<<===---")

                  Case eCostRecordMode.Havi

                End Select
            End Select
          End If


        Next
      End If
    Next

    ' The snapshot control and file are released only after the loop, because every row reads
    ' prices from them.
    _savedFpSpread.Dispose()
    If IO.File.Exists(System.IO.Path.GetTempPath() & "SaveSp.xml") Then
      IO.File.Delete(System.IO.Path.GetTempPath() & "SaveSp.xml")
    End If

    _FpSpread.Refresh()

  End Sub

  ''' <summary>
  ''' Turns each block with a cost record into a new ImmovablesCostRecordEvents for the row's
  ''' immovable and the block's group. Each event is dated with DateExecution, linked to this
  ''' ImmovablesCostRecordExcel, and given values read at offsets 0 to 4. Events whose Oid sits in a
  ''' current-reading Tag are deleted, so a latest reader event is replaced rather than duplicated.
  ''' All creations and deletions go through one CommitChanges.
  ''' </summary>
  Private Sub aFinalizeCostRecords_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aFinalizeCostRecords.Execute
    Dim _objectspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim _object As ImmovablesCostRecordExcel = TryCast(View.SelectedObjects(0), ImmovablesCostRecordExcel)
    Dim _columnCount As Short = _FpSpread.ActiveSheet.ColumnCount
    Dim _rowCount As Short = _FpSpread.ActiveSheet.RowCount
    Dim _delete As New ArrayList

    _WaitFormClass.Initwork(1, 1, _rowCount)
    For i As Integer = 0 To _rowCount - 1 Step +1
      ' The immovable is found by the name in row-header column 2, the same way aInsertCostRecords
      ' does it.
      Dim _immovable As Immovables = _objectspace.FindObject(Of Immovables)(CriteriaOperator.Parse("UniqueObjects.Name=?", _FpSpread.ActiveSheet.RowHeader.Cells(i, 2).Text))
      For j As Integer = 0 To _columnCount - 1 Step +5

        Dim _sid As String = _FpSpread.ActiveSheet.ColumnHeader.Cells(2, j).Text
        If _sid = "" Then
          Continue For
        Else
          Dim _immovableCostRecordGroupFor As ImmovablesCostRecordGroup = _objectspace.FindObject(Of ImmovablesCostRecordGroup)(CriteriaOperator.Parse("Oid=?", _sid))
          Dim _costRecord As ImmovablesCostRecord = _objectspace.FindObject(Of ImmovablesCostRecord)(CriteriaOperator.Parse("ImmovablesCostRecordGroup=? AND Immovables=?", _immovableCostRecordGroupFor, _immovable))
          ' Row and group pairs without a cost record produce no event.
          If _costRecord IsNot Nothing Then 'ez biztos volt
            Dim _ImmovablesCostRecordEvents As ImmovablesCostRecordEvents = _objectspace.CreateObject(Of ImmovablesCostRecordEvents)()
            ' CType turns an empty cell's Nothing into 0, so blank cells are stored as 0.
            _ImmovablesCostRecordEvents.ReadedValue = CType(_FpSpread.ActiveSheet.Cells(i, j + 1).Value, Double)

            If _FpSpread.ActiveSheet.Cells(i, j + 1).Tag IsNot Nothing Then
              Dim _obj As ImmovablesCostRecordEvents = _objectspace.FindObject(Of ImmovablesCostRecordEvents)(CriteriaOperator.Parse("Oid=?", _FpSpread.ActiveSheet.Cells(i, j + 1).Tag.ToString))
              _ImmovablesCostRecordEvents.ReadDate = _object.DateExecution
              ' Old events are only collected here; they are deleted in one call just before the
              ' commit.
              _delete.Add(_obj)
            Else
              _ImmovablesCostRecordEvents.ReadDate = _object.DateExecution
            End If

            _ImmovablesCostRecordEvents.ImmovablesCostRecordExcel = _object
            _ImmovablesCostRecordEvents.ImmovablesCostRecord = _costRecord
            _ImmovablesCostRecordEvents.ReadedValuePrev = CType(_FpSpread.ActiveSheet.Cells(i, j).Value, Double)
            _ImmovablesCostRecordEvents.ReadedValueDiff = CType(_FpSpread.ActiveSheet.Cells(i, j + 2).Value, Double)
            _ImmovablesCostRecordEvents.ReadedValuePrice = CType(_FpSpread.ActiveSheet.Cells(i, j + 3).Value, Double)
            _ImmovablesCostRecordEvents.ReadedValueSumPrice = CType(_FpSpread.ActiveSheet.Cells(i, j + 4).Value, Double)
            _ImmovablesCostRecordEvents.ReadIndex += 1
          Else

          End If

        End If
      Next
      _WaitFormClass.DoWork()
      ' DoEvents lets the progress window repaint during the loop.
      System.Windows.Forms.Application.DoEvents()
    Next

    _objectspace.Delete(_delete)
    _objectspace.CommitChanges()
    _WaitFormClass.FinalWork()

    _FpSpread.Refresh()
    ' After finalizing, the spread is disabled so the committed values cannot be edited further in
    ' this view.
    _FpSpread.Enabled = False


  End Sub

  ''' <summary>
  ''' Reads sheet Munka1 of a user-chosen file through the ACE OLE DB provider, with the first row
  ''' taken as column names. Column 0 must be neither empty nor RTIME. Column 1 is a serial number
  ''' matched against ImmovablesCostRecord.SID, and columns 2 to 5 hold candidate readings. Each
  ''' matching cost record linked to this ImmovablesCostRecordExcel gets the reading picked by its
  ''' SIDChild, written into the current-reading column of its row and block. Values reach the
  ''' database only through a later save or finalize.
  ''' </summary>
  Private Sub aImportCostRecords_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aImportCostRecords.Execute
    Dim _objectspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim _unitOfWork As UnitOfWork = New UnitOfWork(_objectspace.Session.DataLayer)

    Dim _connectionString As String
    Dim _counter As Long = 0

    Dim _rowHeaderLabel As New ArrayList
    Dim _Rtime As New ArrayList
    Dim _serialNumber As New ArrayList
    Dim _vez1 As New ArrayList
    Dim _vez2 As New ArrayList
    Dim _vez3 As New ArrayList
    Dim _ket4 As New ArrayList

    Dim _grayERTEK As Color = ColorTranslator.FromHtml("&Hfff0f0f0")

    Dim _immovablecollection As XPCollection = _objectspace.CreateCollection(GetType(Immovables), CriteriaOperator.Parse("1=2"))
    Dim _sidcollection As XPCollection = _objectspace.CreateCollection(GetType(ImmovablesCostRecordGroup), CriteriaOperator.Parse("1=1"))

    Dim _openFile As OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
    If _openFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Dim _Filename As String = _openFile.FileName

      '----------|||---------- Using OLEDB ----------|||----------
      'connection string section
      _connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;"
      _connectionString = _connectionString & "Data Source=" & _Filename.ToString & ";"
      _connectionString = _connectionString & "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

      Dim _connectionold As New System.Data.OleDb.OleDbConnection(_connectionString)
      Dim _sqlcommands As New System.Data.OleDb.OleDbCommand


      'Sample using OLEDB
      Dim _query As String
      Dim _datareader As System.Data.OleDb.OleDbDataReader
      Dim _datareadercount As System.Data.OleDb.OleDbDataReader
      Dim _countsource As Long = 0
      Try
        With _sqlcommands
          'Set the SELECT statement from the Sheet (excel tab name).
          _query = "select * from [Munka1$]"
          .CommandTimeout = 60
          .Connection = _connectionold
          .CommandType = CommandType.Text
          .CommandText = _query
        End With

        'Open the connection to the Excel file
        _connectionold.Open()

        'There is an active connection?
        If _connectionold.State = ConnectionState.Open Then
          '"Retrieve" the entire content in an OleDbDataReader
          _datareadercount = _sqlcommands.ExecuteReader(CommandBehavior.SingleResult)

          ' The first pass only counts usable rows to size the progress window; the second pass
          ' applies the same filter while reading them.
          While _datareadercount.Read()
            If _datareadercount(0).ToString() <> "" And _datareadercount(0).ToString() <> "RTIME" Then
              _counter = _counter + 1
            Else
              Continue While
            End If
          End While
          _datareadercount.Close()

          _datareader = _sqlcommands.ExecuteReader(CommandBehavior.SingleResult)

          _WaitFormClass.Initwork(1, 1, _counter)
          While _datareader.Read()
            If _datareader(0).ToString <> "" And _datareader(0).ToString <> "RTIME" Then
              ' The lists are parallel, so index i in each list belongs to the same usable source
              ' row.
              _rowHeaderLabel.Add(_datareader(0).ToString)
              _serialNumber.Add(_datareader(1).ToString)
              _vez3.Add(_datareader(4).ToString)
              _vez1.Add(_datareader(2).ToString)
              _vez2.Add(_datareader(3).ToString)
              _ket4.Add(_datareader(5).ToString)
              _WaitFormClass.DoWork()
              System.Windows.Forms.Application.DoEvents()
            Else
              Continue While
            End If

          End While
          _datareader.Close()

        End If
        _connectionold.Close()
      Catch ex As Exception
        MsgBox(ex.Message)
        _connectionold.Close()
      Finally
        _WaitFormClass.FinalWork()
      End Try


    End If
    ' This part runs even when the dialog is cancelled; the lists are then empty and only the
    ' empty-sheet check has any effect.
    Try

      ' A 1 by 1 sheet counts as not laid out. The exception is caught below and shown as a
      ' message.
      If _FpSpread.ActiveSheet.RowCount = 1 And _FpSpread.ActiveSheet.ColumnCount = 1 Then
        Throw New Exception("*Üres az Excel file, nem lehet adatokat importálni!")
      End If

      Dim _object As ImmovablesCostRecordExcel = TryCast(View.SelectedObjects(0), ImmovablesCostRecordExcel)

      For i As Short = 0 To _serialNumber.Count - 1 Step +1
        ' One source row can feed several cost records that share the same SID.
        Dim _collectionOfControl As XPCollection = _objectspace.CreateCollection(GetType(ImmovablesCostRecord), CriteriaOperator.Parse("SID=?", _serialNumber(i)))
        ' The progress window is re-initialised for each source row and advanced once after that
        ' row's records are processed.
        _WaitFormClass.Initwork(1, 1, _collectionOfControl.Count)
        For Each item As ImmovablesCostRecord In _collectionOfControl
          ' Only immovables linked to this ImmovablesCostRecordExcel are filled.
          Dim _ImmovablestoFind As ImmovablesCostRecordExcelImmovables = _objectspace.FindObject(Of ImmovablesCostRecordExcelImmovables)(CriteriaOperator.Parse("Immovables=? AND ImmovablesCostRecordExcel=?", item.Immovables, _object))
          If _ImmovablestoFind IsNot Nothing Then
            For j As Integer = 0 To _FpSpread.ActiveSheet.RowCount - 1 Step +1
              ' Rows are matched by the hidden immovable Oid in row-header column 1, and blocks by
              ' the hidden group Oid in header row 2.
              If _FpSpread.ActiveSheet.RowHeader.Cells(j, 1).Text = _ImmovablestoFind.Immovables.Oid.ToString Then
                For k As Integer = 0 To _FpSpread.ActiveSheet.ColumnCount - 1 Step +5
                  If _FpSpread.ActiveSheet.ColumnHeader.Cells(2, k).Text = item.ImmovablesCostRecordGroup.Oid.ToString Then
                    Dim _NumberCellType1 As New FarPoint.Win.Spread.CellType.NumberCellType()
                    Dim _nfi As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("hu-HU", False).NumberFormat
                    _NumberCellType1.DecimalSeparator = _nfi.NumberDecimalSeparator
                    _NumberCellType1.Separator = _nfi.NumberGroupSeparator
                    _NumberCellType1.DecimalPlaces = item.ImmovablesCostRecordGroup.DecimalPlace
                    _NumberCellType1.NegativeRed = True
                    _FpSpread.ActiveSheet.Cells(j, k + 1).CellType = _NumberCellType1
                    _FpSpread.ActiveSheet.Cells(j, k + 2).CellType = _NumberCellType1

                    Select Case item.SIDChild
                      Case eSIDChild.Két
                        _FpSpread.ActiveSheet.Cells(j, k + 1).Value = Convert.ToDouble(_vez1(i))
                      Case eSIDChild.Hárm
                        _FpSpread.ActiveSheet.Cells(j, k + 1).Value = Convert.ToDouble(_vez2(i))
                      Case eSIDChild.Egy
                        _FpSpread.ActiveSheet.Cells(j, k + 1).Value = Convert.ToDouble(_vez3(i))
                      Case eSIDChild.Ngy
                        _FpSpread.ActiveSheet.Cells(j, k + 1).Value = Convert.ToDouble(_ket4(i))
                      Case eSIDChild.SID_NONE
                        ' Continue For inside the Select resumes the innermost For, the k loop, so
                        ' SID_NONE leaves the cell unchanged.
                        Continue For
                    End Select

                  End If
                Next
              End If
            Next
          End If
        Next
        _WaitFormClass.DoWork()
        System.Windows.Forms.Application.DoEvents()
      Next

    Catch ex As Exception
      MsgBox(ex.Message)

    Finally
      _WaitFormClass.FinalWork()

    End Try

  End Sub

  ''' <summary>
  ''' Reads sheet Sheet of a chosen file, taking column 0 as an immovable name and column 1 as a SID
  ''' and skipping empty and RTIME rows. For each name that matches an Immovables, one
  ''' ImmovablesCostRecord is created for every existing ImmovablesCostRecordGroup, all with that
  ''' row's SID and each with its group's ShortName, and everything is committed at the end.
  ''' Existing records are not checked, so a repeated run adds another full set.
  ''' </summary>
  Private Sub aTempLikor_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTempLikor.Execute
    Dim _objectspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim _unitOfWork As UnitOfWork = New UnitOfWork(_objectspace.Session.DataLayer)

    Dim _connectionString As String
    Dim _immo As New ArrayList
    Dim _sid As New ArrayList
    Dim _openFile As OpenFileDialog = New System.Windows.Forms.OpenFileDialog()

    If _openFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Dim _Filename As String = _openFile.FileName

      '----------|||---------- Using OLEDB ----------|||----------
      'connection string section
      _connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;"
      _connectionString = _connectionString & "Data Source=" & _Filename.ToString & ";"
      _connectionString = _connectionString & "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

      Dim _connectionold As New System.Data.OleDb.OleDbConnection(_connectionString)
      Dim _sqlcommands As New System.Data.OleDb.OleDbCommand


      'Sample using OLEDB
      Dim _query As String
      Dim _datareader As System.Data.OleDb.OleDbDataReader
      Dim _datareadercount As System.Data.OleDb.OleDbDataReader
      Dim _countsource As Long = 0
      Dim _counter As Long = 0
      Try
        With _sqlcommands
          'Set the SELECT statement from the Sheet (excel tab name).
          _query = "select * from [Sheet$]"
          .CommandTimeout = 60
          .Connection = _connectionold
          .CommandType = CommandType.Text
          .CommandText = _query
        End With

        'Open the connection to the Excel file
        _connectionold.Open()

        'There is an active connection?
        If _connectionold.State = ConnectionState.Open Then
          _datareader = _sqlcommands.ExecuteReader(CommandBehavior.SingleResult)
          While _datareader.Read()
            If _datareader(0).ToString() <> "" And _datareader(0).ToString() <> "RTIME" Then
              _immo.Add(_datareader(0).ToString())
              _sid.Add(_datareader(1).ToString())
            End If

          End While

          _datareader.Close()
        End If
      Catch ex As Exception
        MsgBox(ex.Message)
      Finally
        _connectionold.Close()
      End Try

    End If

    ' The criteria 1=1 loads every group.
    Dim _collection As XPCollection = _objectspace.CreateCollection(GetType(ImmovablesCostRecordGroup), CriteriaOperator.Parse("1=1"))
    Dim _counter1 As Short = 0
    For Each _immo1 As Object In _immo
      Dim _immovable As Immovables = _objectspace.FindObject(Of Immovables)(CriteriaOperator.Parse("UniqueObjects.Name=?", _immo1))
      If _immovable IsNot Nothing Then
        For Each item As Object In _collection
          Dim _object As ImmovablesCostRecord = _objectspace.CreateObject(Of ImmovablesCostRecord)()
          _object.Immovables = _objectspace.GetObjectByKey(Of Immovables)(_immovable.Oid)
          _object.SID = _sid(_counter1)
          _object.ImmovablesCostRecordGroup = item
          _object.ShortName = TryCast(item, ImmovablesCostRecordGroup).ShortName
          _object.Save()
        Next
      End If
      ' The counter advances for unmatched names too, which keeps it aligned with _sid.
      _counter1 = _counter1 + 1
    Next
    _objectspace.CommitChanges()
  End Sub

#End Region


  ''' <summary>
  ''' The popup object is created in a separate object space made here, with UnitPrice starting at
  ''' 1.0.
  ''' </summary>
  Private Sub aSetUnitPrice_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSetUnitPrice.CustomizePopupWindowParams
    Dim _additainerObjectSpace As XPObjectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)
    Dim _new As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
    Dim _insert As SetUnitPrice_PopUp = _new.CreateObject(Of SetUnitPrice_PopUp)()
    _insert.UnitPrice = 1.0

    e.View = Application.CreateDetailView(_new, "SetUnitPrice_PopUp_DetailView", False, _insert)
  End Sub

  ''' <summary>
  ''' Writes the popup's unit price into the unit-price column of the chosen group's block on every
  ''' row, overwriting any typed prices; the sheet must already carry the hidden group Oids.
  ''' </summary>
  Private Sub aSetUnitPrice_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSetUnitPrice.Execute
    Dim _objectspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim _newobject As SetUnitPrice_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), SetUnitPrice_PopUp)
    Dim _unitprice As Double = _newobject.UnitPrice
    ' The popup's group belongs to the popup's object space, so it is fetched again by Oid in the
    ' view's object space.
    Dim _group As ImmovablesCostRecordGroup = _objectspace.GetObjectByKey(Of ImmovablesCostRecordGroup)(_newobject.ImmovablesCostRecordGroup.Oid)


    Dim _column As Short = 0

    ' Block starts are every fifth column. With 15 columns, i runs from 0 to 2 and checks columns
    ' 0, 5 and 10 of hidden header row 2.
    For i As Short = 0 To _FpSpread.ActiveSheet.ColumnHeader.Columns.Count / 5 - 1 Step +1


      If _FpSpread.ActiveSheet.ColumnHeader.Cells(2, i * 5).Text = _group.Oid.ToString Then
        ' The price column is offset 3 in the block, so any match gives at least 3 and 0 remains
        ' only when no block matched.
        _column = i * 5 + 3
        Exit For
      Else
      End If

    Next

    If _column <> 0 Then
      For j As Short = 0 To _FpSpread.ActiveSheet.RowCount - 1 Step +1
        _FpSpread.ActiveSheet.Cells(j, _column).Value = _unitprice
      Next
    Else
      Throw New Exception("*Nem lehet beazonosítani a mérőórát!")
    End If


  End Sub
End Class
