' Two persistent XPO classes model one queued outgoing e-mail. EMailSendQueueRows holds the
' sender, recipient, subject, HTML body, three fixed attachment slots and the last send error, and
' belongs to one EMailSendQueueHeader. EMailSendQueueRows_FileAttachment holds one extra file each
' and forms the many side of a second association back to the row. The send action in
' EMailSendQueueVC reads all of these fields. When a row is deleted, it first unlinks the
' AssetsHandling records that point at it and resets their invoice header status.
Imports System
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class EMailSendQueueRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _EMailSendQueueHeader As EMailSendQueueHeader
    ''' <summary>
    ''' XPO pairs the two ends of an association by name, so this string must match the one on
    ''' EMailSendQueueHeader's row collection.
    ''' </summary>
    <Association("EMailSendQueueHeader-EMailSendQueueRows", GetType(EMailSendQueueHeader))>
    Public Property EMailSendQueueHeader As EMailSendQueueHeader
        Get
            Return _EMailSendQueueHeader
        End Get
        Set(ByVal value As EMailSendQueueHeader)
            SetPropertyValue("EMailSendQueueHeader", _EMailSendQueueHeader, value)
        End Set
    End Property

    Private _EMailFrom As String
    <Size(255)>
    Public Property EMailFrom As String
        Get
            Return _EMailFrom
        End Get
        Set(ByVal value As String)
            SetPropertyValue("EMailFrom", _EMailFrom, value)
        End Set
    End Property

    Private _EMailTo As String
    <Size(255)>
    Public Property EMailTo As String
        Get
            Return _EMailTo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("EMailTo", _EMailTo, value)
        End Set
    End Property

    Private _Subject As String
    <Size(255)>
    Public Property Subject As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Subject", _Subject, value)
        End Set
    End Property

    Private _HTMLBody As String
    <Size(-1)>
    Public Property HTMLBody As String
        Get
            Return _HTMLBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("HTMLBody", _HTMLBody, value)
        End Set
    End Property

    ''' <summary>
    ''' The three FileAttachments slots are optional. The send action skips a slot that is Nothing
    ''' and attaches each filled slot as application/pdf.
    ''' </summary>
    Private _FileAttachments1 As FileData
    Public Property FileAttachments1 As FileData
        Get
            Return _FileAttachments1
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("FileAttachments1", _FileAttachments1, value)
        End Set
    End Property


    Private _FileAttachments2 As FileData
    Public Property FileAttachments2 As FileData
        Get
            Return _FileAttachments2
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("FileAttachments2", _FileAttachments2, value)
        End Set
    End Property


    Private _FileAttachments3 As FileData
    Public Property FileAttachments3 As FileData
        Get
            Return _FileAttachments3
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("FileAttachments3", _FileAttachments3, value)
        End Set
    End Property

    ''' <summary>
    ''' The send action sets this to an empty string after a successful send and to the exception
    ''' message when that row's send fails.
    ''' </summary>
    Private _ExceptionMessage As String
    Public Property ExceptionMessage As String
        Get
            Return _ExceptionMessage
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ExceptionMessage", _ExceptionMessage, value)
        End Set
    End Property

    ' Nulling the reference property when the referenced object is deleting. 
    Protected Overrides Sub OnDeleting()
        ' The base deletion logic runs before the referencing records are cleaned up.
        MyBase.OnDeleting()

        ' Loads every AssetsHandling whose EMailSendQueueRows reference is this row. The empty
        ' SortProperty array means the results come back in no particular order.
        Dim xpc As XPCollection(Of AssetsHandling) = New XPCollection(Of AssetsHandling)(Session, CriteriaOperator.Parse("EMailSendQueueRows=?", Me), New SortProperty() {})

        For Each o In xpc
            ' Clearing the reference keeps these AssetsHandling records from pointing at a row
            ' that is being deleted.
            o.EMailSendQueueRows = Nothing
            ' Looks up the status whose QueueIndex is 0, once per loop pass. If no such status
            ' exists, FindObject returns Nothing and the assignment below clears the invoice
            ' header's status.
            Dim actualStatus As AssetsHandlingStatus = Session.FindObject(Of AssetsHandlingStatus)(CriteriaOperator.Parse("QueueIndex=0"))
            ' An AssetsHandling with no invoice header only loses its link to the queue row.
            If o.InvoiceHeader IsNot Nothing Then
                o.InvoiceHeader.AssetsHandlingStatus = actualStatus
            End If
        Next
    End Sub

    ''' <summary>
    ''' Extra attachments beyond the three fixed slots. VisibleInListView(False) keeps this
    ''' collection out of list-view columns.
    ''' </summary>
    <Association("EMailSendQueueRows-EMailSendQueueRows_FileAttachment", GetType(EMailSendQueueRows_FileAttachment)), VisibleInListView(False)>
    Public ReadOnly Property EMailSendQueueRows_FileAttachment() As XPCollection(Of EMailSendQueueRows_FileAttachment)
        Get
            ' GetCollection looks up the association member by name, so this string must equal the
            ' property name.
            Return GetCollection(Of EMailSendQueueRows_FileAttachment)("EMailSendQueueRows_FileAttachment")
        End Get
    End Property

End Class


''' <summary>
''' Unlike the row class, this one carries only DefaultClassOptions, without the attributes that
''' hide it from navigation and creation.
''' </summary>
<DefaultClassOptions>
Public Class EMailSendQueueRows_FileAttachment
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _EMailSendQueueRows As EMailSendQueueRows
    ''' <summary>
    ''' Uses the same association name as the row's attachment collection, which makes this the
    ''' reference end of that one-to-many link.
    ''' </summary>
    <Association("EMailSendQueueRows-EMailSendQueueRows_FileAttachment", GetType(EMailSendQueueRows))>
    Public Property EMailSendQueueRows As EMailSendQueueRows
        Get
            Return _EMailSendQueueRows
        End Get
        Set(ByVal value As EMailSendQueueRows)
            SetPropertyValue("EMailSendQueueRows", _EMailSendQueueRows, value)
        End Set
    End Property

    Private _FileAttachments As FileData
    ''' <summary>
    ''' The send action saves this file into a memory stream and attaches it under the file's own
    ''' name.
    ''' </summary>
    Public Property FileAttachments As FileData
        Get
            Return _FileAttachments
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("FileAttachments", _FileAttachments, value)
        End Set
    End Property

End Class
