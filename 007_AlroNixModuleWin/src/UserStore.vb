Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.Win

''' <summary>
''' Keeps each user's own changes to the application model (layouts, columns) in a file of that
''' user beside the program, instead of the one shared default store.
''' </summary>
Public Class UserStore
    Inherits ModelDifferenceStore

    Private ReadOnly _Application As WinApplication

    Public Sub New(ByVal application As WinApplication)
        _Application = application
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Model_" & SecuritySystem.CurrentUserName & ".xafml"
        End Get
    End Property

    Private ReadOnly Property FileName() As String
        Get
            Return System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Name)
        End Get
    End Property

    Public Overrides Sub Load(ByVal model As ModelApplicationBase)
        If System.IO.File.Exists(FileName) Then model.ReadFromXml(System.IO.File.ReadAllText(FileName))
    End Sub

    Public Overrides Sub SaveDifference(ByVal model As ModelApplicationBase)
        System.IO.File.WriteAllText(FileName, model.WriteToXml())
    End Sub
End Class
