' Stores a file attached to an incoming order header. FileAttachmentBase supplies the file itself,
' and this class adds the link back to the owning OrderInHeader and a free-text file type.
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports DevExpress.Data
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Xpo
Imports DevExpress.XtraReports.UI
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class OrderInHeaderFileAttachment
    Inherits FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _OrderInHeader As OrderInHeader
    ''' <summary>
    ''' The association name must match the one on the OrderInHeader side for the one-to-many link
    ''' to be built. Browsable(False) keeps the owner reference out of the generated editors.
    ''' </summary>
    <Association("OrderInheader-OrderInheaderFileAttachment", GetType(OrderInHeader)), Browsable(False)> _
    Public Property OrderInHeader() As OrderInHeader
        Get
            Return _OrderInHeader
        End Get
        Set(ByVal value As OrderInHeader)
            ' SetPropertyValue stores the value and raises the change notification, so the object
            ' is marked modified for the next commit.
            SetPropertyValue("OrderInHeader", _OrderInHeader, value)
        End Set
    End Property

    Dim _FileType As String
    Public Property FileType() As String
        Get
            Return _FileType
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FileType", _FileType, value)
        End Set
    End Property

End Class
