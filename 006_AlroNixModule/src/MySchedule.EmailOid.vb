''' <summary>
''' The Oid (as text) of the sent (OutlookEMail) or received (OutlookEMailIn) e-mail an activity was
''' made from; empty when the activity has no e-mail.
''' </summary>
Partial Public Class MySchedule

    Public Property Email_Oid() As String
        Get
            Return _Email_Oid
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Email_Oid", _Email_Oid, value)
        End Set
    End Property
    Private _Email_Oid As String = ""
End Class
