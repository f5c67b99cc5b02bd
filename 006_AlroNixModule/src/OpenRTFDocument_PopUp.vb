' Backs a non-persistent pop-up that carries RTF text together with the BusinessDirectory or
' CRM_Opportunities it belongs to. Its appearance rules hide both reference editors at all times,
' so those references are set by code rather than by the user. The same rules switch which save
' action shows. When CRM_Opportunities is assigned, aOpenRTFDocument_SaveBusinessDiretory is
' hidden and aOpenRTFDocument_SaveToCRM_Lead remains. When it is Nothing, the reverse happens.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security.Strategy
Imports System.Reflection
Imports System.ComponentModel.DataAnnotations.Schema
Imports DevExpress.ExpressApp.ConditionalAppearance
<DefaultClassOptions()>
<NavigationItemAttribute(False)>
<CreatableItem(False)>
<NonPersistent()>
<Appearance("OpenRTFDocument_PopUp - Hide BusinessDirectory all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="BusinessDirectory", Visibility:=ViewItemVisibility.Hide)>
<Appearance("OpenRTFDocument_PopUp - Hide CRM_Opportunities all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="CRM_Opportunities", Visibility:=ViewItemVisibility.Hide)>
<Appearance("OpenRTFDocument_PopUp - Hide aOpenRTFDocument_SaveBusinessDiretory", AppearanceItemType.Action, "IsNull(CRM_Opportunities)=False", TargetItems:="aOpenRTFDocument_SaveBusinessDiretory", Visibility:=ViewItemVisibility.Hide)>
<Appearance("OpenRTFDocument_PopUp - Hide aOpenRTFDocument_SaveToCRM_Lead", AppearanceItemType.Action, "IsNull(CRM_Opportunities)", TargetItems:="aOpenRTFDocument_SaveToCRM_Lead", Visibility:=ViewItemVisibility.Hide)>
Public Class OpenRTFDocument_PopUp
    Inherits BaseObject
    ' Fields...
    Private _RTFText As String
    Private _BusinessDirectory As BusinessDirectory
    Private _CRM_Opportunities As CRM_Opportunities

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument2834).
    End Sub


    ''' <summary>
    ''' SizeAttribute.Unlimited lets the RTF markup exceed the default string length.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property RTFText As String
        Get
            Return _RTFText
        End Get
        Set(value As String)
            SetPropertyValue("RTFText", _RTFText, value)
        End Set
    End Property
    Public Property BusinessDirectory As BusinessDirectory
        Get
            Return _BusinessDirectory
        End Get
        Set(value As BusinessDirectory)
            SetPropertyValue("BusinessDirectory", _BusinessDirectory, value)
        End Set
    End Property

    Public Property CRM_Opportunities As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, Value)
        End Set
    End Property

End Class
