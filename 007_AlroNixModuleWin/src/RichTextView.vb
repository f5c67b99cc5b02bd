' Holds rich text for editing without storing it: RichText has unlimited size, and ObjectGUID is
' the only link back to the source object. Because the class is NonPersistent, no table backs it,
' and nothing here writes RichText anywhere.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

''' <summary>
''' An editing copy of a contract template's body; ObjectGUID holds the template's Oid.
''' </summary>
<NonPersistent()> _
Public Class RichTextView
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _RichText As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property RichText() As String
        Get
            Return _RichText
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RichText", _RichText, value)
        End Set
    End Property
    Private _ObjectGUID As Guid
    Public Property ObjectGUID() As Guid
        Get
            Return _ObjectGUID
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue(Of Guid)("ObjectGUID", _ObjectGUID, value)
        End Set
    End Property
End Class
