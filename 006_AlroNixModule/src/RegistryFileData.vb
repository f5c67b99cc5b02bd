' Persistent file attachment, built on FileAttachmentBase, that stores a free-text document type.
' It sits on the many side of the RegistryHeader-RegistryFileData association, so each attachment
' belongs to at most one registry header.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem(False), CreatableItem(False)>
Public Class RegistryFileData
    Inherits FileAttachmentBase
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Protected _RegistryHeader As RegistryHeader
    Private _DocumentType As String
    Private _DocumentFileData As DocumentFileData
    Public Property DocumentType As String
        Get
            Return _DocumentType
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentType", _DocumentType, value)
        End Set
    End Property
    ''' <summary>
    ''' The association name must match the collection on RegistryHeader. Assigning a header adds
    ''' this attachment to that header's collection.
    ''' </summary>
    <Persistent, Association("RegistryHeader-RegistryFileData")>
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property
End Class
