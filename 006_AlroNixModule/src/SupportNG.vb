Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' The number generator of a kind of support document (question, answer, customer meeting); the
''' updater creates one per eSupportType and the documents read it by SupportType.
''' </summary>
<DefaultClassOptions(), NavigationItem(False)>
Public Class SupportNG
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Property SupportType() As eSupportType
        Get
            Return _SupportType
        End Get
        Set(ByVal value As eSupportType)
            SetPropertyValue(Of eSupportType)("SupportType", _SupportType, value)
        End Set
    End Property
    Private _SupportType As eSupportType

    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    Private _NumberGenerator As NumberGenerator
End Class
