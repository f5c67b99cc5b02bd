Imports DevExpress.ExpressApp.Win

''' <summary>
''' Makes a new application of the program's own kind, for LogOnDB to start when the database is
''' changed.
''' </summary>
Public Interface IApplicationFactory
    Function CreateApplication() As WinApplication
End Interface
