Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win
Imports AlroNix.Module

''' <summary>
''' The Windows editors as a user works them: a date typed into a date field is stored in the
''' object (a cleared one leaves it blank, an event's start keeps its time); a list sorted by a column header selects and opens the
''' object of the row shown.
''' </summary>
Public Class EditorChainTests
    <Fact>
    Public Sub TypedDateIsStoredInTheDateMember()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Dim offer = os.CreateObject(Of OfferOutHeader)()
            Dim edit = Editor(app, os, offer, "DateDue")
            edit.Text = "2026.12.20"
            Assert.Equal(New DateTime(2026, 12, 20), offer.DateDue)
            Dim mistake = "2026.13.45"
            For i = 1 To mistake.Length
                edit.Text = mistake.Substring(0, i)
            Next
            Assert.Equal(New DateTime(2026, 12, 20), offer.DateDue)
            edit.Text = ""
            Assert.Equal(DateTime.MinValue, offer.DateDue)
        End Using
    End Sub

    <Fact>
    Public Sub TypedEventStartKeepsItsTime()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Dim meeting = os.CreateObject(Of HRPersonEvent)()
            Editor(app, os, meeting, "StartOn").Text = New DateTime(2025, 3, 12, 9, 0, 0).ToString("g")
            Assert.Equal(New DateTime(2025, 3, 12, 9, 0, 0), meeting.StartOn)
        End Using
    End Sub

    ''' <summary>The Windows editor of the object's member on its detail view.</summary>
    Private Shared Function Editor(ByVal app As XafApplication, ByVal os As IObjectSpace, ByVal obj As Object, ByVal member As String) As Control
        Dim view = app.CreateDetailView(os, obj)
        WinViews.UseWindowsEditors(view)
        Dim pe = view.GetItems(Of PropertyEditor)().First(Function(p) p.PropertyName = member)
        pe.CreateControl()
        Return CType(pe.Control, Control)
    End Function

    <Fact>
    Public Sub SortedListSelectsTheRowShown()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Dim first = os.CreateObject(Of NumberGenerator)(), second = os.CreateObject(Of NumberGenerator)()
            first.ShortName = "ZZ-" & Guid.NewGuid().ToString("N").Substring(0, 6)
            second.ShortName = "AA-" & Guid.NewGuid().ToString("N").Substring(0, 6)
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(NumberGenerator), True)
            list.CollectionSource.Criteria("test") = DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid in (?, ?)", first.Oid, second.Oid)
            Dim window = app.CreateWindow(DevExpress.ExpressApp.TemplateContext.View, Nothing, False)
            window.SetView(list)
            Using form As New Form With {.Width = 800, .Height = 400}
                Dim control = CType(WinViews.CreateViewControl(list, CType(app.ShowViewStrategy, WinShowViewStrategy)), Control)
                control.Dock = DockStyle.Fill
                form.Controls.Add(control)
                form.Show()
                Application.DoEvents()
                ' the header sorts the shown rows so that the list's first object is shown last
                Dim listed = CType(list.CollectionSource.List(0), NumberGenerator)
                Dim table = CType(list.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).Grid.Controls.OfType(Of DataGridView)().Single()
                Dim column = table.Columns.Cast(Of DataGridViewColumn)().First(Function(c) CType(c.Tag, DevExpress.XtraGrid.Columns.GridColumn).FieldName = "ShortName")
                table.Sort(column, If(listed Is second, System.ComponentModel.ListSortDirection.Descending, System.ComponentModel.ListSortDirection.Ascending))
                table.CurrentCell = table.Rows(0).Cells(column.Index)
                Dim shown = If(listed Is second, first, second)
                Assert.Equal(shown.ShortName, table.Rows(0).Cells(column.Index).Value)
                Assert.Same(shown, list.CurrentObject)
                Assert.Equal(New Object() {shown}, list.SelectedObjects.Cast(Of Object)().ToArray())
            End Using
        End Using
    End Sub
End Class
