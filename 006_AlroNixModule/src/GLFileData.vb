' Defines a persisted file attachment with a free-text document type that can be tied to one
' GLHeader through the GLHeader-GLFileData association, and keeps it out of navigation and out of
' the New-object menu.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions, CreatableItem(False), NavigationItem(False)> _
Public Class GLFileData
    Inherits FileAttachmentBase


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _GLHeader As GLHeader
    <Association("GLHeader-GLFileData", GetType(GLHeader))> _
    Public Property GLHeader As GLHeader
        Get
            Return _GLHeader
        End Get
        Set(Value As GLHeader)
            ' Setting the reference through SetPropertyValue lets XPO update the GLHeader side of
            ' the association as well.
            SetPropertyValue("GLHeader", _GLHeader, Value)
        End Set
    End Property

    Private _DocumentType As String
    Public Property DocumentType As String
        Get
            Return _DocumentType
        End Get
        Set(Value As String)
            SetPropertyValue("DocumentType", _DocumentType, Value)
        End Set
    End Property


End Class
