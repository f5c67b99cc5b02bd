''' <summary>
''' A check-list entry that pairs a type with a description; it is never stored in the database,
''' stays out of navigation and cannot be created from the user interface, so code must create and
''' fill it.
''' </summary>
<DevExpress.Persistent.Base.DefaultClassOptions()> _
<DevExpress.Xpo.NonPersistent()> _
<DevExpress.Persistent.Base.NavigationItem(False)> _
<DevExpress.Persistent.Base.CreatableItem(False)> _
Public Class VATReportCheckList
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Private _VATReportCheckListType As eVATReportCheckListType
    Public Property VATReportCheckListType() As eVATReportCheckListType
        Get
            Return _VATReportCheckListType
        End Get
        Set(ByVal value As eVATReportCheckListType)
            ' SetPropertyValue stores the new type through XPO, so change notifications fire for
            ' bound views.
            SetPropertyValue(Of eVATReportCheckListType)("VATReportCheckListType", _VATReportCheckListType, value)
        End Set
    End Property
    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
    <DevExpress.Persistent.Base.ImageEditorAttribute(ListViewImageEditorCustomHeight:=16, ImageSizeMode:=DevExpress.Persistent.Base.ImageSizeMode.Normal)> _
    Public ReadOnly Property ImageType() As System.Drawing.Image
        Get
            ' Computed on each read: eError maps to the "error" image, eWarning to "warning", and
            ' any other type to no image.
            Select Case VATReportCheckListType
                Case eVATReportCheckListType.eError
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("error").Image
                Case eVATReportCheckListType.eWarning
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("warning").Image
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property
    ''' <summary>
    ''' XPO objects are built on a session, even non-persistent ones like this.
    ''' </summary>
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

End Class
