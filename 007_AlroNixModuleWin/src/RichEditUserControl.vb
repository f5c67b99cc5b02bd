Imports DevExpress.XtraRichEdit

''' <summary>
''' A rich text panel: the RichEditControl the controllers work on, and the mail-merge menu item
''' whose links list the fields that can be inserted.
''' </summary>
Public Class RichEditUserControl
    Inherits System.Windows.Forms.UserControl

    Private ReadOnly _RichEditControl As RichEditControl
    Public ReadOnly Property MailingInsertItemLink As DevExpress.XtraBars.BarSubItem = New DevExpress.XtraBars.BarSubItem()

    Public Sub New()
        _RichEditControl = New RichEditControl()
        _RichEditControl.Dock = System.Windows.Forms.DockStyle.Fill
        Controls.Add(_RichEditControl)
    End Sub

    Public ReadOnly Property RichEditControl() As RichEditControl
        Get
            Return _RichEditControl
        End Get
    End Property
End Class
