Imports DevExpress.XtraSpreadsheet

''' <summary>
''' A spreadsheet panel without menus for SpreadSimplePropertyEditor. The edited value travels through SpreadInfo: the
''' workbook saved as .xlsx and written as a Base64 string; an empty string is an empty workbook.
''' </summary>
Public Class SpreadSimpleUserControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SpreadsheetControl1 As SpreadsheetControl

    Public Sub New()
        SpreadsheetControl1 = New SpreadsheetControl()
        SpreadsheetControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Controls.Add(SpreadsheetControl1)
    End Sub

    Public Property SpreadInfo() As String
        Get
            Using _Stream As New IO.MemoryStream()
                SpreadsheetControl1.SaveDocument(_Stream, DevExpress.Spreadsheet.DocumentFormat.OpenXml)
                Return Convert.ToBase64String(_Stream.ToArray())
            End Using
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then Return
            Using _Stream As New IO.MemoryStream(Convert.FromBase64String(value))
                SpreadsheetControl1.LoadDocument(_Stream, DevExpress.Spreadsheet.DocumentFormat.OpenXml)
            End Using
        End Set
    End Property
End Class
