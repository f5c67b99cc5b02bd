' Exception type with only a parameterless constructor, so it carries no custom message.
Imports System

Public Class LongOperationTerminateException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

End Class
