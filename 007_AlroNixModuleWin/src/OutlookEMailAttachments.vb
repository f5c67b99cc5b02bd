' Persistent XPO link object that ties one stored document file to an e-mail record: either an
' outgoing OutlookEMail or an incoming OutlookEMailIn, through two separate named associations.
' The attachment is reached through the e-mail's association collections, not navigation, and
' cannot be created from the UI on its own. OutlookEMail.SendMail reads DocumentFileData.File from
' each linked record to build the Outlook attachments.
Imports DevExpress.ExpressApp.Win.PivotChart
Imports DevExpress.XtraPivotGrid
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class OutlookEMailAttachments
    Inherits BaseObject

    Private _OutlookEMail As OutlookEMail
    ''' <summary>
    ''' Pairs with the OutlookEMailAttachments collection on OutlookEMail under the same association
    ''' name, so setting this reference adds the record to that e-mail's collection.
    ''' </summary>
    <Association("OutlookEMail-OutlookEMailAttachments", GetType(OutlookEMail))> _
    <Browsable(False)> _
    Public Property OutlookEMail() As OutlookEMail
        Get
            Return _OutlookEMail
        End Get
        Set(ByVal value As OutlookEMail)
            SetPropertyValue("OutlookEMail", _OutlookEMail, value)
        End Set
    End Property

    Private _OutlookEMailIn As OutlookEMailIn
    ''' <summary>
    ''' Separate association for incoming mail, so one attachment record can hang off either an
    ''' outgoing or an incoming e-mail.
    ''' </summary>
    <Association("OutlookEMailIn-OutlookEMailAttachments", GetType(OutlookEMailIn))> _
    <Browsable(False)> _
    Public Property OutlookEMailIn() As OutlookEMailIn
        Get
            Return _OutlookEMailIn
        End Get
        Set(ByVal value As OutlookEMailIn)
            SetPropertyValue("OutlookEMailIn", _OutlookEMailIn, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds the file content; SendMail dereferences DocumentFileData.File without a null check, so
    ''' it must be set before sending.
    ''' </summary>
    Private _DocumentFileData As DocumentFileData
    Public Property DocumentFileData() As DocumentFileData
        Get
            Return _DocumentFileData
        End Get
        Set(ByVal value As DocumentFileData)
            SetPropertyValue("DocumentFileData", _DocumentFileData, value)
        End Set
    End Property

    Public Sub New(session As DevExpress.Xpo.Session)
        MyBase.New(session)

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
End Class
