' Stores a note that belongs to a single lead, with a title, a longer description and an optional
' file attachment. The note links to its lead through the association named "CRM_Leads-CRMNote",
' and the lead's CRMNote collection lists the same notes from the other side. The class is kept
' out of navigation and the new-object menu, so notes are created from within a lead.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class CRMNote
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#Region "Lead"
    ''' <summary>
    ''' Lead
    ''' </summary>
    ''' <remarks></remarks>
    <Association("CRM_Leads-CRMNote", GetType(CRM_Leads))> _
    Public Property CRM_Leads() As CRM_Leads
        Get
            Return _CRM_Leads
        End Get
        Set(ByVal Value As CRM_Leads)
            ' Assigning a lead here also adds this note to that lead's CRMNote collection, and
            ' assigning Nothing removes it. Both sides stay in step only while this property is
            ' used, not the field.
            SetPropertyValue("CRM_Leads", _CRM_Leads, Value)
        End Set
    End Property
    Dim _CRM_Leads As CRM_Leads
#End Region

#Region "C?m"
    ''' <summary>
    '''  Megjegyzés" Note címe (Title)
    ''' </summary>
    ''' <remarks></remarks>
    <Size(255)> _
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            ' The Size attribute above limits the Title column to 255 characters.
            SetPropertyValue("Title", _Title, Value)
        End Set
    End Property
    Dim _Title As String
#End Region

#Region "Megjegyzés"
    ''' <summary>
    '''  Megjegyzés" Note tartalma (Description)
    ''' </summary>
    ''' <remarks></remarks>
    <Size(4000)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            ' The Size attribute above limits the Description column to 4000 characters.
            SetPropertyValue("Description", _Description, Value)
        End Set
    End Property
    Dim _Description As String
#End Region

#Region "Attachment"
    ''' <summary>
    '''  Megjegyzés" note csatolmány Attachment
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Attachment() As DevExpress.Persistent.BaseImpl.FileData
        Get
            Return _Attachment
        End Get
        Set(ByVal Value As DevExpress.Persistent.BaseImpl.FileData)
            ' The attachment is a separate FileData object, and this property only holds a
            ' reference to it.
            SetPropertyValue("Attachment", _Attachment, Value)
        End Set
    End Property
    Dim _Attachment As DevExpress.Persistent.BaseImpl.FileData
#End Region

End Class
