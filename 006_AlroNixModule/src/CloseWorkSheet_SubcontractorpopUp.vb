' Non-persistent data holder for a popup dialog, kept out of navigation and not creatable by
' users, that collects two file attachments, a free-length description and a closing date. Every
' setter goes through SetPropertyValue, so the dialog is notified of each change, and nothing is
' written to the database by this object itself.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptionsAttribute, NonPersistent, NavigationItem(False), CreatableItem(False)>
Public Class CloseWorkSheet_SubcontractorpopUp
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Dim _WorkSheetFile As FileData
    Public Property WorkSheetFile() As FileData
        Get
            Return _WorkSheetFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("WorkSheetFile", _WorkSheetFile, value)
        End Set
    End Property
    Dim _SubcontractorInvoice As FileData
    Public Property SubcontractorInvoice() As FileData
        Get
            Return _SubcontractorInvoice
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("SubcontractorInvoice", _SubcontractorInvoice, value)
        End Set
    End Property
    Dim _Description As String
    ''' <summary>
    ''' Size(-1) lifts the default string length limit, so the description may be arbitrarily long.
    ''' </summary>
    <Size(-1)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    ''' <summary>
    ''' A value type with no default set here, so it stays DateTime.MinValue until the dialog
    ''' assigns it.
    ''' </summary>
    Dim _DateClosed As DateTime
    Public Property DateClosed() As DateTime
        Get
            Return _DateClosed
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateClosed", _DateClosed, value)
        End Set
    End Property
End Class
