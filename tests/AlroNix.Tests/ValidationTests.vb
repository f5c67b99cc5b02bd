Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Validation
Imports AlroNix.Module

''' <summary>
''' Validation as the program's windows run it: an action given a validation context in the model is
''' stopped by that context's rules, a commit made by an action checks the Save rules; detail views
''' leave hidden members out and a view the model file names gets its class's items; a class another
''' program registered in the class-number table is saved without a duplicate.
''' </summary>
Public Class ValidationTests
    <Fact>
    Public Sub ActionValidationContextStopsTheAction()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Using window = app.CreateWindow(TemplateContext.View, Nothing, False)
                Dim task = os.CreateObject(Of RegistryTasks)()
                task.RegistryHeader = os.CreateObject(Of RegistryHeader)()
                window.SetView(app.CreateDetailView(os, task))
                Dim action = CType(window.GetController(Of RegistryTaskVC)().Actions("aToTable_RRFC_RegistryTask"), SimpleAction)
                Dim ex = Assert.Throws(Of ValidationException)(Sub() action.DoExecute())
                Assert.Contains("row_RRFC_ContractRows", ex.Message)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CommitOfAnActionIsRefusedForAnEmptyRequiredMember()
        Dim description As String = "Q" & Guid.NewGuid().ToString("N")
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Using window = app.CreateWindow(TemplateContext.View, Nothing, False)
                Dim question = os.CreateObject(Of Question)()
                question.Description = description
                window.SetView(app.CreateDetailView(os, "Question_DetailView", True, question))
                Dim action = CType(window.GetController(Of QuestionVC)().Actions("aCreateQuestion"), SimpleAction)
                Dim ex = Assert.Throws(Of ValidationException)(Sub() action.DoExecute())
                Assert.Contains("Subject", ex.Message)
            End Using
            Using other = TestDatabase.NewObjectSpace(app)
                Assert.Null(other.FindObject(Of Question)(CriteriaOperator.Parse("Description = ?", description)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DetailViewsLeaveHiddenMembersOutAndModelFileViewsGetTheClassItems()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Using window = app.CreateWindow(TemplateContext.View, Nothing, False)
                window.SetView(app.CreateDetailView(os, os.CreateObject(Of RegistryHeader)()))
                Dim header = CType(window.View, DetailView)
                Assert.Null(header.FindItem("ChartOfAccountsYearIsClosed"))
                Assert.NotNull(header.FindItem("ShortName"))
            End Using
            Assert.NotNull(app.CreateDetailView(os, "Question_DetailView_Info", True, os.CreateObject(Of Question)()).FindItem("Subject"))
        End Using
    End Sub

    <Fact>
    Public Sub ClassRegisteredByAnotherProgramIsSaved()
        Dim name As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            ' this program reads the class numbers before the other one registers CarMarks
            os.Session.ExecuteNonQuery("DELETE FROM XPObjectType WHERE TypeName = 'AlroNix.Module.CarMarks'")
            os.GetObjects(Of NumberGenerator)()
            Using otherProgram As New UnitOfWork(New SimpleDataLayer(TestDatabase.ConnectionString))
                Dim theirs As New CarMarks(otherProgram) With {.ShortName = name & "a"}
                otherProgram.CommitChanges()
            End Using
            Dim mine = os.CreateObject(Of CarMarks)()
            mine.ShortName = name & "b"
            os.CommitChanges()
            Using again = TestDatabase.NewObjectSpace(app)
                Assert.Equal(2, again.GetObjects(Of CarMarks)(CriteriaOperator.Parse("StartsWith(ShortName, ?)", name)).Count)
            End Using
        End Using
    End Sub
End Class
