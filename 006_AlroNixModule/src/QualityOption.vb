' An XPO persistent object that is listed under the FinancialStock navigation group. All four text
' properties route their writes through SetPropertyValue, so the session tracks every edit before
' it is saved.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


''' <summary>
''' Quality grade choice with default and English (_GB) texts.
''' </summary>
<DefaultClassOptions> _
<NavigationItem("FinancialStock")> _
Public Class QualityOption
    Inherits BaseObject
    ''' <summary>
    ''' XPO needs this session constructor to create new instances and to load stored rows into the
    ''' given session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue assigns the backing field and raises change notification. Its name
            ' argument must match the property name exactly.
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike Description_GB, this has no Size attribute, so it is held to the default XPO
    ''' length.
    ''' </summary>
    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _ShortName_GB As String
    Public Property ShortName_GB() As String
        Get
            Return _ShortName_GB
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName_GB", _ShortName_GB, value)
        End Set
    End Property

    Private _Description_GB As String
    ''' <summary>
    ''' A size of -1 maps the column to unlimited-length text.
    ''' </summary>
    <Size(-1)> _
    Public Property Description_GB() As String
        Get
            Return _Description_GB
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description_GB", _Description_GB, value)
        End Set
    End Property
End Class
