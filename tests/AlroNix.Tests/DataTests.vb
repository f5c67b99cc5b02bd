' Tests how business objects are stored, validated and numbered through the application's object
' spaces. Each test starts from a freshly updated application and names its records with NewName
' so that runs do not collide. The steps follow the life of a record: commit in one object space,
' read and delete in a second, check in a third. Validation runs on the rule set before
' committing, and number generators are called again after each commit.
Imports DevExpress.Persistent.Validation
Imports AlroNix.Module

''' <summary>
''' The business objects in MariaDB through the program's object spaces: a record saved is loaded
''' again by another object space, found by criteria and by its association, and hidden once deleted;
''' validation rules stop a save; the number generators count on.
''' </summary>
Public Class DataTests
    ''' <summary>
    ''' "T" plus ten hex characters of a new GUID.
    ''' </summary>
    Private Shared Function NewName() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    <Fact>
    Public Sub SavedRecordIsLoadedAgainFoundByAssociationAndHiddenWhenDeleted()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Using os = TestDatabase.NewObjectSpace(app)
                Dim group = os.CreateObject(Of NumberGeneratorGroups)()
                group.ShortName = name
                group.Description = "group " & name
                Dim generator = os.CreateObject(Of NumberGenerator)()
                generator.ShortName = name
                generator.NumberGeneratorGroups = group
                os.CommitChanges()
            End Using
            Using os = TestDatabase.NewObjectSpace(app)
                ' A new object space forces a load from the database instead of reusing the first
                ' space's objects.
                Dim group = os.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName = ?", name))
                Assert.Equal("group " & name, group.Description)
                Dim generator = os.FindObject(Of NumberGenerator)(CriteriaOperator.Parse("NumberGeneratorGroups.ShortName = ?", name))
                ' Within one object space, the association resolves to the same instance that was
                ' already loaded.
                Assert.Same(group, generator.NumberGeneratorGroups)
                os.Delete(generator)
                os.CommitChanges()
            End Using
            Using os = TestDatabase.NewObjectSpace(app)
                ' Deletion is deferred: the row keeps a non-null GCRecord, so FindObject skips it
                ' while a raw SQL count still finds exactly one row.
                Assert.Null(os.FindObject(Of NumberGenerator)(CriteriaOperator.Parse("ShortName = ?", name)))
                Assert.Equal(1, CInt(os.Session.ExecuteScalar("select count(*) from NumberGenerator where GCRecord is not null and ShortName = '" & name & "'")))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RequiredAndUniqueRulesStopTheSave()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim first = os.CreateObject(Of NumberGeneratorGroups)()
            first.ShortName = name
            ' A missing Description fails the rule, and the exception message names that property.
            Dim ex = Assert.Throws(Of ValidationException)(Function() Validator.RuleSet.ValidateAll(os, {first}, DefaultContexts.Save))
            Assert.Contains("Description", ex.Message)
            first.Description = "first"
            Assert.True(Validator.RuleSet.ValidateAll(os, {first}, DefaultContexts.Save))
            os.CommitChanges()
            Dim second = os.CreateObject(Of NumberGeneratorGroups)()
            second.ShortName = name
            second.Description = "second"
            ' The first group is already committed, so a second group with the same ShortName
            ' fails the unique rule.
            Assert.Throws(Of ValidationException)(Function() Validator.RuleSet.ValidateAll(os, {second}, DefaultContexts.Save))
        End Using
    End Sub

    <Fact>
    Public Sub NumberGeneratorGivesTheNextNumberEachTime()
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim generator = os.CreateObject(Of NumberGenerator)()
            generator.ShortName = NewName()
            generator.SerialNumberDigit = 4
            os.CommitChanges()
            ' A commit between the calls stores the counter, so four digits give 0001 and then
            ' 0002.
            Dim first As String = generator.GetNewNumber(generator)
            os.CommitChanges()
            Dim second As String = generator.GetNewNumber(generator)
            Assert.NotEqual(first, second)
            Assert.Contains("0001", first)
            Assert.Contains("0002", second)
        End Using
    End Sub

    <Fact>
    Public Sub NumberGeneratorWithoutYearlyRestartCountsOnWithMonthlyFlagLeftSet()
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim generator = os.CreateObject(Of NumberGenerator)()
            generator.ShortName = NewName()
            ' Monthly restart set, yearly restart cleared: the serial still counts on across
            ' calls.
            generator.NewNumberPerMonth = True
            generator.NewNumberPerYear = False
            os.CommitChanges()
            For Each serial In {"0001", "0002"}
                Assert.Contains(serial, CStr(generator.GetNewNumber(generator)))
                os.CommitChanges()
            Next
        End Using
    End Sub
End Class
