''' <summary>The Windows program's start: the application Program.Main creates and its modules.</summary>
Public Class StartTests
    <Fact>
    Public Sub ApplicationHoldsTheModulesItRegisters()
        ' CreateApplication builds the application the way Program.Main does.
        Using app As AlroNixWindowsFormsApplication = AlroNixWindowsFormsApplication.CreateApplication()
            ' Setup runs before Modules is read, so the test inspects the module set the
            ' application runs with.
            app.Setup()
            Dim types = app.Modules.Select(Function(m) m.GetType()).ToList()
            Assert.Contains(GetType(AlroNix.Module.AlroNixModule), types)
            Assert.Contains(GetType(AlroNix.Module.Win.AlroNixWindowsFormsModule), types)
            Assert.Contains(GetType(AlroNix.Module.CSharp.CSharpModule), types)
            Assert.Contains(GetType(DevExpress.ExpressApp.Security.SecurityModule), types)
            ' The application name is checked alongside the four required module types.
            Assert.Equal("AlroNix", app.ApplicationName)
        End Using
    End Sub
End Class
