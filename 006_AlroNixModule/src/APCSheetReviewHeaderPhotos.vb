' Defines a persistent XPO object that holds one photo file for an APCSheetReviewHeader. The
' controller's add-photos action creates one of these for each file the user picks.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
<DefaultClassOptions>
<CreatableItem(False), NavigationItem(False)>
Public Class APCSheetReviewHeaderPhotos
    Inherits BaseObject

    Sub   New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Place here your initialization code.
    End Sub
    ''' <summary>
    ''' Both required-field rules run in the Save context, so a photo row cannot be committed
    ''' without a header or without a FileData attached.
    ''' </summary>
    <RuleRequiredField("APCSheetReviewHeaderPhotos - APCSheetReviewHeader", DefaultContexts.Save)>
    Public Property APCSheetReviewHeader() As APCSheetReviewHeader
        Get
            Return _APCSheetReviewHeader
        End Get
        Set(ByVal value As APCSheetReviewHeader)
            SetPropertyValue("APCSheetReviewHeader", _APCSheetReviewHeader, value)
        End Set
    End Property
    Private _APCSheetReviewHeader As APCSheetReviewHeader
    ''' <summary>
    ''' PhotoFile refers to a separate FileData object, which the controller fills from disk and
    ''' later writes back out to open the photo.
    ''' </summary>
    <RuleRequiredField("APCSheetReviewHeaderPhotos - PhotoFile", DefaultContexts.Save)>
    Public Property PhotoFile() As FileData
        Get
            Return _PhotoFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("PhotoFile", _PhotoFile, value)
        End Set
    End Property
    Private _PhotoFile As FileData

End Class
