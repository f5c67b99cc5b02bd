' Runs after the schema update to fill or adjust this module's data; it only calls the XAF base
' updater, so no data is changed here.
Imports DevExpress.ExpressApp
Imports AlroNix.Module
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Updating
Imports DevExpress.Persistent.Base

Public Class Updater
    Inherits ModuleUpdater
    Public Sub New(ByVal ObjectSpace As IObjectSpace, ByVal currentDBVersion As Version)
        MyBase.New(ObjectSpace, currentDBVersion)
    End Sub
    Public Overrides Sub UpdateDatabaseAfterUpdateSchema()
        MyBase.UpdateDatabaseAfterUpdateSchema()
    End Sub
End Class
