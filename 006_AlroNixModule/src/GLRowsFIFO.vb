' Pairs an incoming GLRows with an outgoing GLRows and records an in amount and an out amount for
' the pair. It is hidden from navigation, browsing and creation, so only code creates or reads
' these records.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel

<DefaultClassOptions> _
<NavigationItem(False)> _
<Browsable(False)> _
<CreatableItem(False)> _
Public Class GLRowsFIFO
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' Both references are plain links without an Association, so GLRows gets no automatic
    ''' collection of these pairings.
    ''' </summary>
    Private _GLRowsIn As GLRows
    Public Property GLRowsIn As GLRows
        Get
            Return _GLRowsIn
        End Get
        Set(value As GLRows)
            SetPropertyValue("GLRowsIn", _GLRowsIn, value)
        End Set
    End Property

    Private _GLRowsOut As GLRows
    Public Property GLRowsOut As GLRows
        Get
            Return _GLRowsOut
        End Get
        Set(value As GLRows)
            SetPropertyValue("GLRowsOut", _GLRowsOut, value)
        End Set
    End Property

    ''' <summary>
    ''' Both amounts start at 0, and nothing in this class checks them against the linked rows.
    ''' </summary>
    Private _InAmountDEV As Double = 0
    Public Property InAmountDEV As Double
        Get
            Return _InAmountDEV
        End Get
        Set(value As Double)
            SetPropertyValue("InAmountDEV", _InAmountDEV, value)
        End Set
    End Property

    Private _OutAmountDEV As Double = 0
    Public Property OutAmountDEV As Double
        Get
            Return _OutAmountDEV
        End Get
        Set(value As Double)
            SetPropertyValue("OutAmountDEV", _OutAmountDEV, value)
        End Set
    End Property
End Class
