''' <summary>
''' Carries three connection settings: database kind, server name, database name.
''' </summary>
Public Class GetInfoClass
    Public Property SQLType As AlroNix.Module.eSQLType
    Public Property SQLServer As String
    Public Property SQLDatabase As String

End Class
