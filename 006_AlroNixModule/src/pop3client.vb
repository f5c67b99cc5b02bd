' Holds one POP3 message's id, size, retrieval flag and text, and defines an exception type that
' carries a POP3 error message.
Imports System
Imports System.Net.Sockets

Public Class POP3Message

    Public Sub New()
        MailID = 0
        ByteCount = 0
        Retrieved = False
        Message = Nothing
    End Sub

    Public MailID As Integer
    Public ByteCount As Integer
    Public Retrieved As Boolean
    Public Message As String

    ''' <summary>
    ''' Returns Nothing until Message is set.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Message
    End Function
End Class

Public Class POP3Exception
    Inherits ApplicationException
    Public Sub New(ByVal str As String)
        MyBase.New(str)
    End Sub

End Class
