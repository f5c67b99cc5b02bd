' Records the outcome for one row of a regeneration run: the row's index, a text result and an
' error type. It uses a non-persistent object that is hidden from navigation and creation, so the
' values last only as long as the instance.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions, NonPersistent, CreatableItem(False), NavigationItem(False)> _
Public Class OrderInRegenerator_PopUp
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Starting at eNotSet gives every fresh instance an explicit no-result marker. A caller
        ' can then tell an untouched instance from one whose error type was filled in, instead of
        ' relying on the enum's default member.
        Me.RegeneratorErrorType = eRegeneratorErrorType.eNotSet
    End Sub

    Dim _ResultString As String
    Dim _RowIndex As Long

    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    ''' <summary>
    ''' The Size attribute caps ResultString at 255 characters.
    ''' </summary>
    <Size(255)>
    Public Property ResultString() As String
        Get
            Return _ResultString
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ResultString", _ResultString, value)
        End Set
    End Property

    Dim _RegeneratorErrorType As eRegeneratorErrorType

    Public Property RegeneratorErrorType() As eRegeneratorErrorType
        Get
            Return _RegeneratorErrorType
        End Get
        Set(ByVal value As eRegeneratorErrorType)
            SetPropertyValue("RegeneratorErrorType", _RegeneratorErrorType, value)
        End Set
    End Property
End Class
