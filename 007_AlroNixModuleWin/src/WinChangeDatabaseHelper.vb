''' <summary>
''' State of a database change between two applications. SkipLogonDialog makes the new
''' application log on with LogOnDB.Logon instead of asking; AuthenticatedUserLogonFailed tells
''' Program.Main that this automatic logon failed, so it starts again with the logon window.
''' </summary>
Public Module WinChangeDatabaseHelper
    Public SkipLogonDialog As Boolean = False
    Public AuthenticatedUserLogonFailed As Boolean = False
End Module
