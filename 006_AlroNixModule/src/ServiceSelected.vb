' Persistent row that records one service picked in a ServiceFinder, with a quantity and a
' free-text description. The hidden MasterKey matches the finder's key.
' ServiceFinder.ServiceSelected reads back only the rows whose MasterKey equals its own.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class ServiceSelected
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _MasterKey As Guid
    ''' <summary>
    ''' Browsable(False) keeps the grouping key out of every view and editor.
    ''' </summary>
    <Browsable(False)>
    Public Property MasterKey As Guid
        Get
            Return _MasterKey
        End Get
        Set(value As Guid)
            SetPropertyValue(Of Guid)("MasterKey", _MasterKey, value)
        End Set
    End Property

    Private _Services As Services
    Public Property Services As Services
        Get
            Return _Services
        End Get
        Set(value As Services)
            SetPropertyValue(Of Services)("Services", _Services, value)
        End Set
    End Property


    Private _QTT As Double
    ''' <summary>
    ''' Quantity is a Double, so fractional amounts are accepted.
    ''' </summary>
    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

End Class
