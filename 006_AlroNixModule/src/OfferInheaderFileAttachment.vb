' Stores a file attached to an incoming offer and links it to its OfferInHeader through a named
' XPO association, while keeping the type out of navigation and the new-object menu.
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()>
<NavigationItem(False), CreatableItem(False)>
Public Class OfferInheaderFileAttachment
    Inherits FileAttachmentBase
    Private _FileType As String
    Private _OfferInHeader As OfferInHeader
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The association name must equal the one on OfferInHeader.OfferInheaderFileAttachment, and
    ''' setting this reference also places the file in that collection.
    ''' </summary>
    <Association("OfferInheader-OfferInheaderFileAttachment", GetType(OfferInHeader)), Browsable(False)> _
    Public Property OfferInHeader As OfferInHeader
        Get
            Return _OfferInHeader
        End Get
        Set(ByVal value As OfferInHeader)
            SetPropertyValue("OfferInHeader", _OfferInHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' Free text with no rule on its contents.
    ''' </summary>
    Public Property FileType() As String
        Get
            Return _FileType
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FileType", _FileType, value)
        End Set
    End Property
End Class
