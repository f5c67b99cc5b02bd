Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Demos


''' <summary>
''' A file attached to a VATReport. The file content and name handling come from FileAttachmentBase.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class VATReportFileAttachment
    Inherits FileAttachmentBase


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Browsable(False) hides the back reference in the UI. Attachments are reached through the
    ''' report's collection, whose association name must match this one.
    ''' </summary>
    <Association("VATReport-VATReportFileAttachment", GetType(VATReport)), Browsable(False)> _
    Public Property VATReport() As VATReport
        Get
            Return _VATReport
        End Get
        Set(ByVal Value As VATReport)
            SetPropertyValue("VATReport", _VATReport, Value)
        End Set
    End Property
    Private _VATReport As VATReport

    ''' <summary>
    ''' A string with no Size attribute gets XPO's default column size of 100 characters.
    ''' </summary>
    Public Property FileType() As String
        Get
            Return _FileType
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("FileType", _FileType, Value)
        End Set
    End Property
    Private _FileType As String
End Class
