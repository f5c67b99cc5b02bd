' Tests the document features through the program's controllers, as a user would run them. Test
' data is named from the per-test name field, and the constructor clears the shared dialog
' messages so that assertions of "no messages" see only this test's dialogs. OpenFromList selects
' an object in a fresh list view and returns whatever view the action creates, or Nothing when it
' shows none. Document adds a directory entry with an attached file. Stored results are read back
' through a new object space, or a new application, so the assertions check what reached the
' database.
Imports System.IO
Imports AlroNix.Module.Win
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports View = DevExpress.ExpressApp.View

''' <summary>
''' The document jobs through the program's own controllers: a spreadsheet of the business directory
''' opened, computed and saved, an RTF template's fields filled and the document filed in a folder, and
''' the texts used before offered again on an invoice.
''' </summary>
Public Class DocumentChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs
    ''' <summary>
    ''' "D" plus nine hex characters. xUnit builds a new instance for each test, so every test gets
    ''' its own name.
    ''' </summary>
    Private ReadOnly name As String = "D" & Guid.NewGuid().ToString("N").Substring(0, 9)

    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>Selects the object in its list view in a window and runs the action there; returns the view it opens.</summary>
    Private Shared Function OpenFromList(Of T As Controller)(ByVal app As XafApplication, ByVal selected As Object, ByVal id As String) As View
        ' The list gets its own object space, so the selected object has to be fetched into that
        ' space with GetObject before it can be selected.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim list = app.CreateListView(os, selected.GetType(), True)
        Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
        window.SetView(list)
        list.SetSelection({os.GetObject(selected)})
        Dim opened As View = Nothing
        ' The controller is looked up by its type T, and the action by id within that controller.
        Dim action = window.GetController(Of T)().Actions(id)
        AddHandler action.Executed, Sub(s, e) opened = e.ShowViewParameters.CreatedView
        CType(action, SimpleAction).DoExecute()
        Return opened
    End Function

    ''' <summary>
    ''' Nothing is committed here. Entries made in one test share the same ShortName, so lookups
    ''' also filter by file name.
    ''' </summary>
    Private Function Document(ByVal os As IObjectSpace, ByVal fileName As String, ByVal content As Stream) As BusinessDirectory
        Dim doc = os.CreateObject(Of BusinessDirectory)()
        doc.ShortName = name
        doc.FileData = os.CreateObject(Of FileData)()
        doc.FileData.LoadFromStream(fileName, content)
        Return doc
    End Function

    <Fact>
    Public Sub SpreadsheetDocumentOpenedComputedAndSaved()
        ' An in-memory workbook with A3 = A1*A2; with 2 and 3 it computes 6.
        Dim book As New DevExpress.Spreadsheet.Workbook()
        Dim sheet = book.Worksheets(0)
        sheet.Cells("A1").SetValue(2)
        sheet.Cells("A2").SetValue(3)
        sheet.Cells("A3").Formula = "=A1*A2"
        Dim bytes As New MemoryStream()
        book.SaveDocument(bytes, DevExpress.Spreadsheet.DocumentFormat.OpenXml)
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim sheetDoc = Document(os, name & ".xlsx", New MemoryStream(bytes.ToArray()))
            ' A one-byte text file, used as an entry that is not a spreadsheet.
            Dim text = Document(os, name & ".txt", New MemoryStream(New Byte() {65}))
            os.CommitChanges()
            ' a plain text file is no spreadsheet: the action opens nothing
            Assert.Null(OpenFromList(Of BusinessDirectory_VC)(app, text, "aBusinessDirectory_OpenSpreadDocument"))
            Dim popup = CType(OpenFromList(Of BusinessDirectory_VC)(app, sheetDoc, "aBusinessDirectory_OpenSpreadDocument"), DetailView)
            ' The popup gets a window so that its controllers are created for it.
            app.CreateWindow(TemplateContext.View, Nothing, False).SetView(popup)
            Dim item = popup.FindItem("SpreadXML")
            ' Builds the control of only this item, enough to reach the SpreadsheetControl inside
            ' it.
            item.CreateControl()
            Dim control = CType(item.Control, Control).Controls.OfType(Of DevExpress.XtraSpreadsheet.SpreadsheetControl)().Single()
            Assert.Equal("6", control.Document.Worksheets(0).Cells("A3").DisplayText)
            ' With A1 set to 5, the formula should give 5*3 = 15 once saved.
            control.Document.Worksheets(0).Cells("A1").SetValue(5)
            ' Ctrl+S: the save command the program puts in the control's command factory
            control.GetService(Of DevExpress.XtraSpreadsheet.Services.ISpreadsheetCommandFactoryService)().CreateCommand(DevExpress.XtraSpreadsheet.Commands.SpreadsheetCommandId.FileSave).Execute()
        End Using
        ' A second application reads the stored file from the database.
        Using app = TestDatabase.UpdatedApplication()
            Dim saved As New MemoryStream()
            ' Filters on both name and file name so the spreadsheet entry is picked, not the text
            ' entry.
            TestDatabase.NewObjectSpace(app).FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("ShortName = ? And FileData.FileName = ?", name, name & ".xlsx")).FileData.SaveToStream(saved)
            ' Rewinds the stream before loading, since SaveToStream leaves the position at the
            ' end.
            saved.Position = 0
            Dim back As New DevExpress.Spreadsheet.Workbook()
            back.LoadDocument(saved, DevExpress.Spreadsheet.DocumentFormat.OpenXml)
            Assert.Equal("=A1*A2", back.Worksheets(0).Cells("A3").Formula)
            ' The value 15 shows that both the edit and the recalculation were saved.
            Assert.Equal(15.0, back.Worksheets(0).Cells("A3").Value.NumericValue)
        End Using
    End Sub

    <Fact>
    Public Sub RTFTemplateFilledWithTheTypedValuesIsFiledInTheChosenFolder()
        ' Two DOCVARIABLE fields, Buyer first and then Price; the popup's rows(0) and rows(1) are
        ' filled in that order.
        Dim body As New DevExpress.XtraRichEdit.RichEditControl()
        With body.Document
            .InsertText(.CaretPosition, "Buyer: ")
            .Fields.Add(.CaretPosition, "DOCVARIABLE Buyer")
            .InsertText(.CaretPosition, ", price: ")
            .Fields.Add(.CaretPosition, "DOCVARIABLE Price")
        End With
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim folder = os.CreateObject(Of BusinessDirectory)()
            folder.ShortName = name
            Dim template = os.CreateObject(Of RTFDocumentsHandler)()
            template.ShortName = name
            ' The template is stored as the control's RTF text.
            template.DocumentBody = body.RtfText
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(RTFDocumentsHandler), True)
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            window.SetView(list)
            list.SetSelection({template})
            ' the popup lists a row per field, whose value the user types
            TestDatabase.AcceptPopup(Of AlroNix.Module.Win.RTFDocumentsHandlerVC)(app, window, "aRFTDocuments_CreateBusinessDirectoryDocument",
                Sub(v)
                    CType(v.CurrentObject, RTFDocumentsCreatorHeader).RTFExportFileType = eRTFExportFileType.eRTF
                    ' The target folder has to be the copy fetched into the popup's own object
                    ' space.
                    CType(v.CurrentObject, RTFDocumentsCreatorHeader).BusinessDirectory = v.ObjectSpace.GetObject(folder)
                    Dim rows = CType(CType(v, DetailView).FindItem("RTFDocumentsCreatorRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.CollectionSource.List
                    CType(rows(0), RTFDocumentsCreatorRows).ValueString = "Kovacs Ltd"
                    CType(rows(1), RTFDocumentsCreatorRows).ValueString = "25000"
                End Sub)
            ' No dialog messages means the program reported no error.
            Assert.Empty(dialogs.Messages)
            Dim saved As New MemoryStream()
            ' The filed document is found as the child of the folder.
            TestDatabase.NewObjectSpace(app).FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("BusinessDirectory_Parent.Oid = ?", folder.Oid)).FileData.SaveToStream(saved)
            Dim filed As New DevExpress.XtraRichEdit.RichEditControl With {.RtfText = Text.Encoding.UTF8.GetString(saved.ToArray())}
            ' The field results replace the fields in the document's plain text.
            Assert.Equal("Buyer: Kovacs Ltd, price: 25000", filed.Document.GetText(filed.Document.Range))
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceDescriptionTakenFromTheTextsUsedBeforeForTheCompany()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim company = os.CreateObject(Of CustomersFrom)()
            company.FullName = name
            ' A repeated text and an empty one are included; the picker is expected to offer only
            ' the two distinct non-empty texts.
            For Each text As String In {"first " & name, "second " & name, "first " & name, ""}
                Dim inv = os.CreateObject(Of InvoiceHeader)()
                inv.CustomersFrom = company
                inv.Description = text
            Next
            os.CommitChanges()
            Dim popup = os.CreateObject(Of ORI_Invoice_Popup)()
            popup.CustomersFrom = company
            ' the invoice popup of the incoming order, in its dialog window as the program opens it
            Dim window = app.CreateWindow(TemplateContext.PopupWindow, {New DevExpress.ExpressApp.SystemModule.DialogController()}, False)
            window.SetView(app.CreateDetailView(os, "ORI_Invoice_Popup_DetailView", False, popup))
            Dim action = CType(window.GetController(Of TextCollection_VC)().Actions("aInvoiceHeader_Description"), PopupWindowShowAction)
            ' GetPopupWindowParams builds the picker's list view without showing it.
            Dim picker = CType(action.GetPopupWindowParams().View, DevExpress.ExpressApp.ListView)
            Dim texts = picker.CollectionSource.List.Cast(Of TextCollection)().ToList()
            ' The texts are sorted because the order of the list is not checked.
            Assert.Equal({"first " & name, "second " & name}, texts.Select(Function(t) t.RowGroup).OrderBy(Function(t) t))
            Dim pick = app.CreateWindow(TemplateContext.PopupWindow, Nothing, False)
            pick.SetView(picker)
            ' nothing picked: the program says so and leaves the description as it was
            action.DoExecute(pick)
            Assert.Contains("*Nem lett kiválasztva egyetlen sor sem!", dialogs.Messages)
            Assert.Null(popup.Description)
            ' Every offered text is selected for the second run.
            picker.SetSelection(texts)
            action.DoExecute(pick)
            ' each picked text on its own line, in the order picked
            Assert.Equal(String.Join(vbCrLf, texts.Select(Function(t) t.RowGroup)), popup.Description)
        End Using
    End Sub

    <Fact>
    Public Sub LeadsApartmentsGridInsertedIntoItsOfferDocument()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim group = os.CreateObject(Of ImmovablesGroups)()
            group.ShortName = name
            ' A parameters record for the group that holds no document.
            os.CreateObject(Of ImmovablesGroupsParameters)().ImmovablesGroups = group
            Dim lead = os.CreateObject(Of CRMEstate_Leads)()
            lead.LastName = "Lead" & name
            lead.ImmovablesPriceListHeader = os.CreateObject(Of ImmovablesPriceListHeader)()
            lead.ImmovablesPriceListHeader.ImmovablesGroups = group
            Dim stair = os.CreateObject(Of Stairways)()
            stair.ImmovablesGroups = group
            Dim floor = os.CreateObject(Of Floors)()
            floor.ImmovablesGroups = group
            floor.ShortName = "Floor" & name
            For Each tag As String In {"A" & name, "B" & name}
                Dim flat = os.CreateObject(Of Apartments)()
                flat.ImmovableGroups = group
                flat.UniqueTag = tag
                flat.Stairway = stair
                flat.Floor = floor
                ' a Yes/No and an amount column: the table prints Van/Nincs and the amount as #,##0.00
                flat.IsTerrace = tag.StartsWith("A")
                ' This amount is formatted with the current culture's #,##0.00 pattern, for
                ' example "1,234.50" under en-US.
                flat.AreaNettoForCostRecord = 1234.5
                Dim chosen = os.CreateObject(Of CRMEstate_Leads_Immovables)()
                chosen.CRMEstate_Leads = lead
                chosen.Immovables = flat
            Next
            os.CommitChanges()
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            window.SetView(app.CreateDetailView(os, "CRMEstate_Leads_DetailView", True, lead))
            ' the lead's form with the grids of its lists, as the program shows it
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(window.View, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            CType(window.GetController(Of InsertGridToRTF_VC)().Actions("aInsertGridToRTF"), SimpleAction).DoExecute()
            ' the group's parameters hold no document: the built-in offer template takes the lead's apartments as a table
            Dim body = lead.DocumentBody
            ' The marker text must not remain in the produced body.
            Assert.DoesNotContain("imapartmentsim", body)
            Assert.Contains("\intbl", body)
            Assert.Contains("{\fs16\cf0 A" & name & "}\cell", body)
            Assert.Contains("{\fs16\cf0 B" & name & "}\cell", body)
            Assert.Contains("{\fs16\cf0 Van}\cell", body)
            Assert.Contains("{\fs16\cf0 Nincs}\cell", body)
            ' The amount cell is right-aligned with \qr.
            Assert.Contains("\qr " & Format(1234.5, "#,##0.00") & "}\qr\cell", body)
            ' a reference column prints the text its cell shows, the floor's name
            Assert.Contains("{\fs16\cf0 Floor" & name & "}\cell", body)
        End Using
    End Sub

    <Fact>
    Public Sub EntryDraggedIntoAFolderAfterAFileWasDroppedOnTheDirectoryTree()
        ' A temp file, named like the test, for dropping on the tree.
        Dim file = Path.Combine(Path.GetTempPath(), name & ".txt")
        IO.File.WriteAllText(file, "offer")
        Using app = TestDatabase.UpdatedApplication(), form As New System.Windows.Forms.Form With {.Width = 800, .Height = 400}
            Dim os = TestDatabase.NewObjectSpace(app)
            For Each entry As String In {"first " & name, "second " & name, "entry " & name}
                Dim b = os.CreateObject(Of BusinessDirectory)()
                b.ShortName = entry
                ' Two folders and one ordinary entry, told apart by the "entry" prefix.
                b.IsFolder = Not entry.StartsWith("entry")
            Next
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(BusinessDirectory), True)
            ' The criterion under the key "test" limits the list to this test's records.
            list.CollectionSource.Criteria("test") = CriteriaOperator.Parse("EndsWith(ShortName, ?)", name)
            TestDatabase.Show(app, list)
            Dim control = CType(DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)), System.Windows.Forms.Control)
            control.Dock = System.Windows.Forms.DockStyle.Fill
            form.Controls.Add(control)
            ' The form is shown and DoEvents run so the tree lays out its nodes and their Bounds
            ' are real.
            form.Show()
            System.Windows.Forms.Application.DoEvents()
            Dim treeList = CType(list.Editor, DevExpress.ExpressApp.TreeListEditors.Win.TreeListEditor).TreeList
            Dim tree = treeList.Controls.OfType(Of System.Windows.Forms.TreeView)().Single()
            ' Single throws unless exactly one top-level node has the text.
            Dim node = Function(text As String) tree.Nodes.Cast(Of System.Windows.Forms.TreeNode)().Single(Function(n) n.Text = text)
            Dim drop = Sub(data As System.Windows.Forms.DataObject, onto As String)
                           Dim p = tree.PointToScreen(New Drawing.Point(node(onto).Bounds.X + 2, node(onto).Bounds.Y + 2))
                           ' OnDragDrop is protected, so it is called through reflection on the
                           ' TreeList. The point is converted to screen coordinates, 2 pixels
                           ' inside the node's bounds, so the hit test lands on that node.
                           GetType(System.Windows.Forms.Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(treeList, {New System.Windows.Forms.DragEventArgs(data, 0, p.X, p.Y, System.Windows.Forms.DragDropEffects.All, System.Windows.Forms.DragDropEffects.All)})
                       End Sub
            ' the entry picked, a file dropped into the first folder, then the still picked entry dragged into the second
            tree.SelectedNode = node("entry " & name)
            ' The dropped file becomes a new entry, named as the file without its extension, which
            ' the first assertion looks up by name.
            drop(New System.Windows.Forms.DataObject(System.Windows.Forms.DataFormats.FileDrop, {file}), "first " & name)
            ' This time the data is the selected TreeNode itself.
            drop(New System.Windows.Forms.DataObject(tree.SelectedNode), "second " & name)
            Dim check = TestDatabase.NewObjectSpace(app)
            Assert.Equal("first " & name, check.FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("ShortName = ?", name)).BusinessDirectory_Parent.ShortName)
            Assert.Equal("second " & name, check.FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("ShortName = ?", "entry " & name)).BusinessDirectory_Parent.ShortName)
        End Using
    End Sub

    <Fact>
    Public Sub LeadWhoseProjectHasNoParametersGetsItsGridInTheBuiltInOffer()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' No parameters record is created for this group.
            Dim group = os.CreateObject(Of ImmovablesGroups)()
            group.ShortName = name
            Dim lead = os.CreateObject(Of CRMEstate_Leads)()
            lead.ImmovablesPriceListHeader = os.CreateObject(Of ImmovablesPriceListHeader)()
            lead.ImmovablesPriceListHeader.ImmovablesGroups = group
            Dim flat = os.CreateObject(Of Apartments)()
            flat.ImmovableGroups = group
            flat.UniqueTag = "A" & name
            flat.Stairway = os.CreateObject(Of Stairways)()
            flat.Floor = os.CreateObject(Of Floors)()
            Dim chosen = os.CreateObject(Of CRMEstate_Leads_Immovables)()
            chosen.CRMEstate_Leads = lead
            chosen.Immovables = flat
            os.CommitChanges()
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            window.SetView(app.CreateDetailView(os, "CRMEstate_Leads_DetailView", True, lead))
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(window.View, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' no parameters record for the lead's project: the built-in offer template takes the table
            CType(window.GetController(Of InsertGridToRTF_VC)().Actions("aInsertGridToRTF"), SimpleAction).DoExecute()
            Assert.Contains("{\fs16\cf0 A" & name & "}\cell", lead.DocumentBody)
        End Using
    End Sub

    <Fact>
    Public Sub LeadsGridInsertedAtTheCaretOfItsOfferDocument()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim lead = os.CreateObject(Of CRMEstate_Leads)()
            ' The body is a minimal RTF document holding the word Offer, which must survive the
            ' insert.
            lead.DocumentBody = "{\rtf1 Offer\par}"
            Dim flat = os.CreateObject(Of Apartments)()
            flat.ImmovableGroups = os.CreateObject(Of ImmovablesGroups)()
            flat.UniqueTag = "A" & name
            flat.Stairway = os.CreateObject(Of Stairways)()
            flat.Floor = os.CreateObject(Of Floors)()
            Dim chosen = os.CreateObject(Of CRMEstate_Leads_Immovables)()
            chosen.CRMEstate_Leads = lead
            chosen.Immovables = flat
            os.CommitChanges()
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            window.SetView(app.CreateDetailView(os, "CRMEstate_Leads_DetailView", True, lead))
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(window.View, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' the lead's immovables grid goes in as a table where the caret stands
            CType(window.GetController(Of InsertGridToRTF_VC)().Actions("aInsertGridToRTFCurrentPos"), SimpleAction).DoExecute()
            Assert.Contains("\intbl", lead.DocumentBody)
            ' The existing text stays next to the inserted table.
            Assert.Contains("Offer", lead.DocumentBody)
        End Using
    End Sub

    <Fact>
    Public Sub GridCopiedAndInsertedIntoAnRTFDocumentOfTheDirectory()
        ' Creating and disposing an application updates the database before the real application
        ' starts.
        TestDatabase.UpdatedApplication().Dispose()
        TestDatabase.UseSignInService()
        Using app = AlroNixWindowsFormsApplication.CreateApplication()
            app.Setup()
            ' A real logon as SysAdmin into the test company, unlike the other tests.
            app.Logon(New ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "ALRONIX_TEST"})
            Dim strategy = CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)
            Dim os = TestDatabase.NewObjectSpace(app)
            For Each group As String In {"first " & name, "second " & name}
                os.CreateObject(Of ImmovablesGroups)().ShortName = group
            Next
            Dim doc = Document(os, name & ".rtf", New MemoryStream(Text.Encoding.ASCII.GetBytes("{\rtf1 Offer\par}")))
            os.CommitChanges()
            ' the grid of a list: Get grid to RTF text keeps it for the user
            Dim list = app.CreateListView(os, GetType(ImmovablesGroups), True)
            ' Limits the grid to the two groups of this test.
            list.CollectionSource.Criteria("test") = CriteriaOperator.Parse("EndsWith(ShortName, ?)", name)
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            window.SetView(list)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, strategy)
            ' Copies the list's grid as RTF so a later insert can use it.
            CType(window.GetController(Of RTFCopy_VC)().Actions("aGetGridToRTFText"), SimpleAction).DoExecute()
            ' the directory's RTF document opened, the grid inserted at the caret and saved
            Dim popup = OpenFromList(Of BusinessDirectory_VC)(app, doc, "aBusinessDirectory_OpenRTFDocument")
            ' The popup is put in the same window so that window's BusinessDirectory_VC acts on
            ' the RTF view.
            window.SetView(popup)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(popup, strategy)
            CType(window.GetController(Of BusinessDirectory_VC)().Actions("aOpenRTFDocument_InsertTable"), SimpleAction).DoExecute()
            CType(window.GetController(Of BusinessDirectory_VC)().Actions("aOpenRTFDocument_SaveBusinessDiretory"), SimpleAction).DoExecute()
            Assert.Empty(dialogs.Messages)
        End Using
        Using app = TestDatabase.UpdatedApplication()
            Dim saved As New MemoryStream()
            Dim stored = TestDatabase.NewObjectSpace(app).FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("ShortName = ?", name))
            stored.FileData.SaveToStream(saved)
            Dim rtf = Text.Encoding.UTF8.GetString(saved.ToArray())
            ' Offer may appear at any index, while both group names must appear after index 0; the
            ' RTF text is the message shown on failure.
            Assert.True(rtf.IndexOf("Offer") >= 0 AndAlso rtf.IndexOf("first " & name) > 0 AndAlso rtf.IndexOf("second " & name) > 0, rtf)
            ' the saved file's dates, each in its own field
            Assert.NotEqual(Date.MinValue, stored.FileCreated)
            Assert.NotEqual(Date.MinValue, stored.FileModified)
        End Using
    End Sub
End Class
