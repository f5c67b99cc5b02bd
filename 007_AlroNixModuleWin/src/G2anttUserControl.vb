''' <summary>
''' User control that stores a string in G2anttInfo, backed by the public _G2anttInfo property; its
''' own Load handler and the Exg2antt Load handler are empty.
''' </summary>
Public Class G2anttUserControl
    Public Property _G2anttInfo As String

    Public Property G2anttInfo() As String
        Get
            Return _G2anttInfo
        End Get
        Set(ByVal value As String)
            _G2anttInfo = value
        End Set
    End Property

    Private Sub G2anttUserControl_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub Exg2antt_Load(sender As Object, e As EventArgs) Handles Exg2antt.Load

    End Sub
End Class
