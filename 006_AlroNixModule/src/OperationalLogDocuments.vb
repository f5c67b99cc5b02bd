' Holds one file attached to an operational log. FileAttachmentBase stores the file content, and
' the association links each attachment to a single OperationalLog. The OperationalLogDocuments
' collection and FirstDocument on the log read these records.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions(), CreatableItem(False), NavigationItem(False)>
Public Class OperationalLogDocuments
    Inherits FileAttachmentBase
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _OperationalLog As OperationalLog
    ''' <summary>
    ''' The association name must match the one on OperationalLog.OperationalLogDocuments so that
    ''' XPO pairs the two ends.
    ''' </summary>
    <Association("OperationalLog-OperationalLogDocuments", GetType(OperationalLog))>
    Public Property OperationalLog() As OperationalLog
        Get
            Return _OperationalLog
        End Get
        Set(ByVal Value As OperationalLog)
            SetPropertyValue(Of OperationalLog)("OperationalLog", _OperationalLog, Value)
        End Set
    End Property
End Class
