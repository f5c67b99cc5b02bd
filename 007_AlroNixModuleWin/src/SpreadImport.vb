Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

''' <summary>
''' The single record the updater seeds for spreadsheet imports.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class SpreadImport
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
End Class
