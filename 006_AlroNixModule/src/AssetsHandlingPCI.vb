' Persistent XPO record holding one row of figures for an AssetsHandling parent: a type string, an
' execution date, two Double balances and naming text. It is hidden from navigation and cannot be
' created directly in the UI, so rows reach it only through the AssetsHandling association or
' through code. Every setter goes through SetPropertyValue, which raises change notifications and
' marks the object modified for the next commit.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class AssetsHandlingPCI
    Inherits BaseObject

    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _AssetsHandling As AssetsHandling
    ''' <summary>
    ''' The association name must match the one on the AssetsHandling side exactly, spelling
    ''' included. XPO pairs the two ends by this string to build the parent's collection.
    ''' </summary>
    <Association("AssetsHandlin-AssetsHandlingPCI", GetType(AssetsHandling))>
    Public Property AssetsHandling() As AssetsHandling
        Get
            Return _AssetsHandling
        End Get
        Set(ByVal value As AssetsHandling)
            SetPropertyValue(Of AssetsHandling)("AssetsHandling", _AssetsHandling, value)
        End Set
    End Property

    Dim _MainType As String
    Public Property MainType() As String
        Get
            Return _MainType
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("MainType", _MainType, value)
        End Set
    End Property

    Dim _DateExecution As DateTime
    ''' <summary>
    ''' The property is spelled DateExectution while its field is _DateExecution. The name passed to
    ''' SetPropertyValue must keep the property's spelling, or the change notification would name a
    ''' member that does not exist.
    ''' </summary>
    Public Property DateExectution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateExectution", _DateExecution, value)
        End Set
    End Property

    Dim _BallanceHUF As Double
    ''' <summary>
    ''' Balances are Double, so totals over many rows can pick up binary rounding error.
    ''' </summary>
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property

    Dim _BallanceDEV As Double
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property

    Dim _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Dim _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

End Class
