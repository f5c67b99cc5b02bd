Imports System.Windows.Forms

''' <summary>
''' The spreadsheet shown by SpreadPropertyEditor. SpreadInfo is the property the editor binds to.
''' </summary>
Public Class SpreadUserControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SpreadsheetControl1 As DevExpress.XtraSpreadsheet.SpreadsheetControl

    Public Sub New()
        SpreadsheetControl1 = New DevExpress.XtraSpreadsheet.SpreadsheetControl()
        SpreadsheetControl1.Dock = DockStyle.Fill
        Controls.Add(SpreadsheetControl1)
    End Sub

    Private _SpreadInfo As String
    Public Property SpreadInfo() As String
        Get
            Return _SpreadInfo
        End Get
        Set(ByVal value As String)
            _SpreadInfo = value
        End Set
    End Property
End Class
