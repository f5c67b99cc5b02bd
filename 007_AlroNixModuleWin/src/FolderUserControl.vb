''' <summary>
''' Keeps a folder path in a text box beside a browse button: FolderName reads and writes the text,
''' a folder picked in the dialog replaces it, and resizing pins the button right, widening the text
''' box.
''' </summary>
Public Class FolderUserControl

    Public Property FolderName As Object
    Get
        Return TextEdit1.Text
    End Get
    Set(value As Object)
        TextEdit1.Text = CStr(value)
    End Set
    End Property

    Private Sub FolderUserControl_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        TextEdit1.Width = Me.Width - SimpleButton1.Width
        SimpleButton1.Left = Me.Width - SimpleButton1.Width
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        If FolderBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            TextEdit1.Text = FolderBrowserDialog.SelectedPath.ToString
        End If
    End Sub
End Class
