Imports System.Windows.Forms

''' <summary>
''' The rich text editor shown by RichEditPropertyEditor, with the mail-merge field menu.
''' RtfText is the property the editor binds to.
''' </summary>
Public Class RichEditUserControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents RichEditControl As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents MailingInsertItemLink As DevExpress.XtraBars.BarSubItem

    Public Sub New()
        RichEditControl = New DevExpress.XtraRichEdit.RichEditControl()
        RichEditControl.Dock = DockStyle.Fill
        MailingInsertItemLink = New DevExpress.XtraBars.BarSubItem()
        Controls.Add(RichEditControl)
    End Sub

    Public Property RtfText() As String
        Get
            Return RichEditControl.RtfText
        End Get
        Set(ByVal value As String)
            RichEditControl.RtfText = value
        End Set
    End Property
End Class
