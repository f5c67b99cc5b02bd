' Keeps a spreadsheet control in the inventory header and inventory parameters detail views in
' step with the worksheet file stored on the current object. When the Excel editor's control is
' created, the stored file is written to a temp file and opened into the spread. On any save
' action, the spread is written to a temp file and loaded back into a new FileData on the object.
' The spread reference captured at control creation is shared by the save handler, the Changed
' handler and the three actions. The actions build a product-list template, copy the parameters'
' worksheet into a header, and fill in quantities from inventory records, with WaitFormClass
' showing progress.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule

Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports FarPoint.Win.Spread


Partial Public Class InventoryVC
    Inherits AlroNix.Module.InventoryVC


    ''' <summary>
    ''' Spread control of the view's Excel editor. It is set when the editor's control is created or
    ''' when a parameters worksheet is copied in, and it is read by the save handler and all three
    ''' actions.
    ''' </summary>
    Private _FpSpread As FarPoint.Win.Spread.FpSpread
    ''' <summary>
    ''' Progress helper. Its Initwork, DoWork and FinalWork are attached to the base controller's
    ''' events while active, and the update action also calls them directly.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass


    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Each handler added here is removed in OnDeactivated with an equal delegate, so repeated
        ' activation does not stack handlers on these events.
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork

        ' In the header view, new, clone and delete are switched off under an empty key, which
        ' OnDeactivated switches back on. All three save actions route to one handler, so the
        ' spread is stored whichever save button is used.
        If View.Id = "InventoryHeader_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", False)
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndCloseAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndNewAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            ' The header's Changed event copies the parameters' worksheet into a header that has
            ' none yet.
            Dim _InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)
            AddHandler _InventoryHeader.Changed, AddressOf InventoryHeader_DetailView_SetWorksheetTemplateXLS_Changed
        End If

        ' The parameters view shares the same save handler but leaves the new, clone and delete
        ' controllers active.
        If View.Id = "InventoryParameters_DetailView" Then
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndCloseAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndNewAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
        End If


    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork

        ' Mirrors OnActivated: the same empty key is set back to True, and the same save handlers
        ' are detached.
        If View.Id = "InventoryHeader_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", True)
            RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndCloseAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndNewAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
        End If

        If View.Id = "InventoryParameters_DetailView" Then
            RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndCloseAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
            RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndNewAction.Executing, AddressOf InventoryHeader_DetailView_SaveAction_Executing
        End If
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        ' Only the first ExcelPropertyEditor is used. Its control may not exist yet here, so the
        ' spread is captured later in ControlCreated rather than read now.
        If View.Id = "InventoryHeader_DetailView" Or View.Id = "InventoryParameters_DetailView" Then
            Dim _DetailView As DetailView = TryCast(View, DetailView)
            If _DetailView IsNot Nothing Then
                If _DetailView.GetItems(Of ExcelPropertyEditor)().Count > 0 Then
                    Dim _ViewItem As DevExpress.ExpressApp.Editors.ViewItem = _DetailView.GetItems(Of ExcelPropertyEditor)()(0)
                    If _ViewItem IsNot Nothing Then
                        AddHandler _ViewItem.ControlCreated, AddressOf ExcelControlViewItem_ControlCreated
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs in Executing, before the save action does its work. The spread is serialized to a temp
    ''' file, read back into a fresh FileData named "Excel worksheet.xls", and assigned to the
    ''' current object, so the save that follows persists it.
    ''' </summary>
    Private Sub InventoryHeader_DetailView_SaveAction_Executing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim _TempExcel As String = Path.GetTempPath + "InSpread.xml"

        ' The temp file is created for both views before the view is checked. fs1 is closed at the
        ' end on every path, even when nothing was written to it.
        Dim fs1 As New FileStream(_TempExcel, FileMode.Create)

        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If View.Id = "InventoryHeader_DetailView" Then

            Dim _InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)
            If _InventoryHeader IsNot Nothing Then

                If _FpSpread IsNot Nothing Then
                    ' A header without a document number does not get its spread stored.
                    If Not String.IsNullOrEmpty(_InventoryHeader.DocumentNumber) Then
                        _FpSpread.Save(fs1, False)
                        ' fs1 must be closed before the file is reopened, because the second
                        ' FileStream cannot open it while fs1 still holds it for writing.
                        fs1.Close()
                        Dim fs As New FileStream(_TempExcel, FileMode.Open)
                        ' Each save attaches a new FileData in the view's session instead of
                        ' rewriting the existing one.
                        _InventoryHeader.ExcelFile = New FileData(_XPObjectSpace.Session)
                        _InventoryHeader.ExcelFile.LoadFromStream("Excel worksheet.xls", fs)
                        _InventoryHeader.Save()
                        fs.Close()
                    End If
                End If
            End If
        End If

        If View.Id = "InventoryParameters_DetailView" Then
            Dim _InventoryParameters As InventoryParameters = TryCast(View.SelectedObjects(0), InventoryParameters)
            If _InventoryParameters IsNot Nothing Then
                If _FpSpread IsNot Nothing Then
                    ' The parameters view has no document-number condition; the spread is stored
                    ' whenever both the object and the spread exist.
                    _FpSpread.Save(fs1, False)
                    fs1.Close()
                    Dim fs As New FileStream(_TempExcel, FileMode.Open)
                    _InventoryParameters.ExcelFile = New FileData(_XPObjectSpace.Session)
                    _InventoryParameters.ExcelFile.LoadFromStream("Excel worksheet.xls", fs)
                    _InventoryParameters.Save()
                    fs.Close()
                End If
            End If
        End If

        fs1.Close()
    End Sub

    ''' <summary>
    ''' Called once the editor's WinForms control exists. It captures the spread and, for an already
    ''' persisted object with a stored file, loads that file into it, so a new object starts with an
    ''' empty sheet.
    ''' </summary>
    Private Sub ExcelControlViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim control As Object = (CType(sender, DevExpress.ExpressApp.Editors.ViewItem)).Control
        ' The control is expected to be an ExcelUserControl, which exposes the spread as
        ' FpSpreadControl.
        _FpSpread = (TryCast(control, ExcelUserControl)).FpSpreadControl

        ' This temp name differs from the one used by the save handler.
        Dim _TempExcel As String = Path.GetTempPath + "OutSpread.xml"
        Dim fs As New FileStream(_TempExcel, FileMode.Create)

        If View.Id = "InventoryHeader_DetailView" Then
            Dim _InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)

            Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            If Not _XPObjectSpace.Session.IsNewObject(_InventoryHeader) Then

                If _InventoryHeader IsNot Nothing Then
                    If _InventoryHeader.ExcelFile IsNot Nothing Then
                        _InventoryHeader.ExcelFile.SaveToStream(fs)
                        ' The stream is closed before Open, so the spread reads the complete,
                        ' flushed file.
                        fs.Close()
                        _FpSpread.Open(_TempExcel)
                    End If
                End If
            End If
        End If

        If View.Id = "InventoryParameters_DetailView" Then
            Dim _InventoryParameters As InventoryParameters = TryCast(View.SelectedObjects(0), InventoryParameters)

            Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            If Not _XPObjectSpace.Session.IsNewObject(_InventoryParameters) Then
                If _InventoryParameters IsNot Nothing Then
                    If _InventoryParameters.ExcelFile IsNot Nothing Then
                        _InventoryParameters.ExcelFile.SaveToStream(fs)
                        fs.Close()
                        ' Same sequence as for the header: dump the stored file, close it, then
                        ' open it into the spread.
                        _FpSpread.Open(_TempExcel)
                    End If
                End If
            End If
        End If

        fs.Close()
    End Sub

    ''' <summary>
    ''' Fires on any change to the header object, but acts only while the header has no ExcelFile
    ''' and its parameters have one. Once a file is set, later changes do nothing. For example,
    ''' choosing a parameters record that has a worksheet gives the header that FileData and shows
    ''' it in the spread.
    ''' </summary>
    Private Sub InventoryHeader_DetailView_SetWorksheetTemplateXLS_Changed(ByVal sender As Object, ByVal e As DevExpress.Xpo.ObjectChangeEventArgs)
        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)

        If _InventoryHeader.ExcelFile Is Nothing Then
            If _InventoryHeader.InventoryParameters IsNot Nothing AndAlso _InventoryHeader.InventoryParameters.ExcelFile IsNot Nothing Then
                ' The header now refers to the parameters' FileData object.
                _InventoryHeader.ExcelFile = _InventoryHeader.InventoryParameters.ExcelFile
                If _InventoryHeader.ExcelFile IsNot Nothing Then
                    Dim _TempExcel As String = Path.GetTempPath + "Temp.xls"
                    Dim fs As System.IO.FileStream = Nothing
                    fs = System.IO.File.Create(_TempExcel)
                    _InventoryHeader.ExcelFile.SaveToStream(fs)
                    ' This needs the editor's control to exist already. Otherwise the file is
                    ' written to disk but not opened, and the spread keeps its old content.
                    If (TryCast(View, DetailView)).GetItems(Of ExcelPropertyEditor)()(0).ExcelUserControl IsNot Nothing Then
                        _FpSpread = (TryCast(View, DetailView)).GetItems(Of ExcelPropertyEditor)()(0).ExcelUserControl.FpSpreadControl
                        ' The stream is closed only here, after the data is written, so Open
                        ' reads a flushed file.
                        fs.Close()
                        _FpSpread.Open(_TempExcel)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a blank template with one row per product whose DangerClass is nonzero, sorted by
    ''' ShortName ascending, starting at row 4. For example, 25 matching products give 4 header rows
    ''' + 25 = 29 rows, with data at indices 4 to 28.
    ''' </summary>
    Private Sub aInventoryParameters_CreateProductsListInSpread_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aInventoryParameters_CreateProductsListInSpread.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim ProductsCollection As XPCollection(Of Products) = New XPCollection(Of Products)(_XPObjectSpace.Session, CriteriaOperator.Parse("DangerClass<>0"))
        ProductsCollection.Sorting.Add(New DevExpress.Xpo.SortProperty("ShortName", DevExpress.Xpo.DB.SortingDirection.Ascending))

        If _FpSpread IsNot Nothing Then
            ' Reset clears earlier content and spans before the sheet is resized, so the header is
            ' drawn on a fresh sheet.
            _FpSpread.Reset()
            ' The 11 columns match the header layout built in LoadXLSHeader, which uses columns 0
            ' to 10.
            _FpSpread.ActiveSheet.ColumnCount = 11
            _FpSpread.ActiveSheet.RowCount = 4 + ProductsCollection.Count
            _FpSpread.AllowDragFill = True
            _FpSpread.AllowColumnMove = True
            _FpSpread.AllowRowMove = True

            ' The header fills rows 0 to 3, which is why data rows start at index 4 and the row
            ' count adds 4.
            LoadXLSHeader()

            ' Auto filter is enabled on the product name column.
            _FpSpread.ActiveSheet.Columns(1).AllowAutoFilter = True

            Dim i As Integer = 4

            For Each _Row In ProductsCollection
                ' Column 0 holds the product Oid as text. The update action reads it back to find
                ' inventory records, so the Oid must stay in column 0 and the data must start at
                ' row 4.
                _FpSpread.ActiveSheet.Cells(i, 0).Text = _Row.Oid.ToString
                ' Line breaks in the name are replaced with spaces, so each product stays on a
                ' single line in the sheet.
                _FpSpread.ActiveSheet.Cells(i, 1).Text = _Row.ShortName.Replace(Environment.NewLine, " ")
                i += 1

            Next
            _FpSpread.Refresh()

        End If

    End Sub

    ''' <summary>
    ''' Draws a fixed four-row header on the active sheet. Row 0 is a title spanning all 11 columns.
    ''' Rows 1 and 2 hold captions: columns 0, 1, 9 and 10 span both rows, columns 2 to 5 and 6 to 8
    ''' share a group caption in row 1 with sub-captions in row 2. Row 3 numbers the columns.
    ''' </summary>
    Private Sub LoadXLSHeader()

        'Header felépítése
        '1.cella fejléc
        _FpSpread.ActiveSheet.AddSpanCell(0, 0, 1, 11)
        With _FpSpread.ActiveSheet.Cells(0, 0)
            .Text = "A/2 adatlap: ÜZEMADATOK-VESZÉLYES ANYAGOK"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Center
        End With

        '2.cella fejléc
        _FpSpread.ActiveSheet.AddSpanCell(1, 0, 2, 1)
        With _FpSpread.ActiveSheet.Cells(1, 0)
            .Text = "Termék OID"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
            ' Row height is set on the whole row through the cell, so it applies to every caption
            ' in row 1.
            .Row.Height = 40
        End With

        'ProductName
        _FpSpread.ActiveSheet.AddSpanCell(1, 1, 2, 1)
        With _FpSpread.ActiveSheet.Cells(1, 1)
            .Text = "A nem nevesített veszélyes anyag megnevezése (az 1. melléklet 2. táblázat alapján)"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With

        ' This group caption covers columns 2 to 5, whose individual sub-captions are set in row
        ' 2.
        _FpSpread.ActiveSheet.AddSpanCell(1, 2, 1, 4)
        With _FpSpread.ActiveSheet.Cells(1, 2)
            .Text = "Nemzetközileg elfogadott egyértelmû azonosítása (CAS-szám, szükség szerint IUPAC név, kereskedelmi megnevezés, empirikus formula)"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With

        ' This group caption covers columns 6 to 8.
        _FpSpread.ActiveSheet.AddSpanCell(1, 6, 1, 3)
        With _FpSpread.ActiveSheet.Cells(1, 6)
            .Text = "A veszélyes anyag 1. melléklet 2. táblázat 1. oszlopa szerinti veszélyességi osztályba sorolása az R mondatok és az ADR szerinti osztályozás feltüntetésével"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With

        _FpSpread.ActiveSheet.AddSpanCell(1, 9, 2, 1)
        With _FpSpread.ActiveSheet.Cells(1, 9)
            .Text = "Jelen lévõ maximális mennyisége (tonna)"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With
        _FpSpread.ActiveSheet.AddSpanCell(1, 10, 2, 1)
        With _FpSpread.ActiveSheet.Cells(1, 10)
            .Text = "A besorolásnál figyelembe vett küszöbmennyiség (tonna)"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With

        'Második sor felirata
        With _FpSpread.ActiveSheet.Cells(2, 2)
            .Text = "CAS szám"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
            ' Row 2 gets the same 40-unit height as row 1.
            .Row.Height = 40
        End With
        With _FpSpread.ActiveSheet.Cells(2, 3)
            .Text = "IUPAC név"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With
        With _FpSpread.ActiveSheet.Cells(2, 4)
            .Text = "kereskedelmi megnevezés"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With
        With _FpSpread.ActiveSheet.Cells(2, 5)
            .Text = "empirikus formula"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With
        With _FpSpread.ActiveSheet.Cells(2, 6)
            .Text = "R mondatok"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With
        With _FpSpread.ActiveSheet.Cells(2, 7)
            .Text = "ADR osztály"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With
        With _FpSpread.ActiveSheet.Cells(2, 8)
            .Text = "Az 1. melléklet 2. táblázat 1. oszlopa szerinti osztályba sorolás"
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Bottom
        End With

        ' Columns 0 to 5 are numbered "0." to "5.". Columns 6 to 8 are merged below and share
        ' "6.".
        For i As Integer = 0 To 5
            With _FpSpread.ActiveSheet.Cells(3, i)
                .Text = i.ToString & "."
                .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                .VerticalAlignment = CellVerticalAlignment.Center
            End With
        Next

        For i As Integer = 9 To 10
            With _FpSpread.ActiveSheet.Cells(3, i)
                ' The numbering skips the merged block, so i = 9 gives "7." and i = 10 gives "8.".
                .Text = (i - 2).ToString & "."
                .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                .VerticalAlignment = CellVerticalAlignment.Center
            End With
        Next

        _FpSpread.ActiveSheet.AddSpanCell(3, 6, 1, 3)

        With _FpSpread.ActiveSheet.Cells(3, 6)
            .Text = "6."
            .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .VerticalAlignment = CellVerticalAlignment.Center
        End With
    End Sub

    ''' <summary>
    ''' Copies the parameters' worksheet into the header, commits, then shows the header's stored
    ''' file in the spread. Unlike the Changed handler, this replaces a worksheet the header already
    ''' has.
    ''' </summary>
    Private Sub aInventoryHeader_LoadSpreadFromParameters_Execute_1(sender As Object, e As SimpleActionExecuteEventArgs) Handles aInventoryHeader_LoadSpreadFromParameters.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)

        If _InventoryHeader IsNot Nothing Then
            If _InventoryHeader.InventoryParameters IsNot Nothing Then
                If _InventoryHeader.InventoryParameters.ExcelFile IsNot Nothing Then
                    _InventoryHeader.ExcelFile = _InventoryHeader.InventoryParameters.ExcelFile
                End If
            End If
        End If

        ' The commit runs even when nothing was copied, and it saves every pending change in the
        ' object space, not just the worksheet.
        _XPObjectSpace.CommitChanges()
        ' Neither the parameters nor the header may have a stored worksheet yet; the sheet is then
        ' left as it is.
        If _InventoryHeader Is Nothing OrElse _InventoryHeader.ExcelFile Is Nothing Then Exit Sub

        ' The file is dumped to a temp path and opened from there, as in the other load paths.
        Dim _TempExcel As String = Path.GetTempPath + "InSpread.xls"

        Dim fs As New FileStream(_TempExcel, FileMode.Create)


        _InventoryHeader.ExcelFile.SaveToStream(fs)
        fs.Close()
        _FpSpread.Open(_TempExcel)
        ' Refresh redraws the spread after the newly opened file is loaded.
        _FpSpread.Refresh()
    End Sub

    ''' <summary>
    ''' For each data row from index 4, finds this header's InventorySC record whose product Oid
    ''' equals the text in column 0, and writes its quantity in tonnes into column 9 as formatted
    ''' text. Rows with no matching record are left unchanged.
    ''' </summary>
    Private Sub aInventoryHeader_UpdateInventorySpread_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aInventoryHeader_UpdateInventorySpread.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)

        If _FpSpread IsNot Nothing Then
            ' The progress display is initialised before the loop, advanced once per row, and
            ' closed by FinalWork after the loop.
            _WaitFormClass.Initwork(1, 1, _FpSpread.ActiveSheet.RowCount - 1)
            For i As Integer = 4 To _FpSpread.ActiveSheet.RowCount - 1
                _WaitFormClass.DoWork()
                ' The criterion's placeholders are filled in order: first the current header, then
                ' the Oid text from column 0.
                Dim _InventorySC As InventorySC = _XPObjectSpace.FindObject(Of InventorySC)(CriteriaOperator.Parse("InventoryHeader=? AND Products.Oid=?", _InventoryHeader, _FpSpread.ActiveSheet.Cells(i, 0).Text))
                If _InventorySC IsNot Nothing Then
                    Select Case UCase(_InventorySC.Products.Units.ShortName)
                        Case "KG"
                            _FpSpread.ActiveSheet.Cells(i, 9).Value = Format(_InventorySC.QTT / 1000, "#,##0.0000")
                        Case "T"
                            _FpSpread.ActiveSheet.Cells(i, 9).Value = Format(_InventorySC.QTT, "#,##0.0000")
                        Case "L", "I"
                            _FpSpread.ActiveSheet.Cells(i, 9).Value = Format(_InventorySC.QTT / 1000, "#,##0.0000")
                        Case Else
                            _FpSpread.ActiveSheet.Cells(i, 9).Value = Format(0, "#,##0.0000")
                    End Select
                End If
            Next
            ' The sheet is redrawn once, after every row has been written, rather than after each
            ' row.
            _FpSpread.Refresh()
            _WaitFormClass.FinalWork()
        End If
    End Sub

End Class
