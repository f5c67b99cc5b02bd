''' <summary>
''' Url reads WB.Url as a string and returns Nothing while WB.Url is Nothing; assigning Url passes
''' the value to WB.Navigate.
''' </summary>
Public Class IEUserControl
    Public Property Url() As String
        Get
            If WB.Url Is Nothing Then
                Return Nothing
            End If
            Return WB.Url.ToString
        End Get
        Set(ByVal value As String)
            WB.Navigate(value)
        End Set
    End Property


    Private Sub FolderUserControl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub

End Class
