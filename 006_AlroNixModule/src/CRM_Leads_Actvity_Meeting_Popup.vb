' Non-persistent popup object that gathers a meeting's details: person, subject, contact,
' location, start date and notes. Nothing is mapped to storage, so the values exist only on this
' in-memory instance for the code that shows the popup to read. Every property is a direct field
' wrapper whose setter raises no change notification.
#Region "Namespace Imports"

Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports System.Windows.Forms
#End Region

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
<NonPersistent()>
Public Class CRM_Leads_Actvity_Meeting_Popup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ' Fields...
    Private _HRPerson As HRPerson
    Private _Subject As String
    Private _lkpContacts As Contacts
    Private _txtLocation As String
    Private _dteMeetingStartDate As Date
    Private _Description As String

    Public Property HRPerson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            _HRPerson = value
        End Set
    End Property
    Public Property [Subject]() As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            _Subject = value
        End Set
    End Property
    ''' <summary>
    ''' Contacts is backed by _lkpContacts and Location by _txtLocation, so the field names differ
    ''' from the property names.
    ''' </summary>
    Public Property Contacts() As Contacts
        Get
            Return _lkpContacts
        End Get
        Set(ByVal value As Contacts)
            _lkpContacts = value
        End Set
    End Property


    Public Property Location() As String
        Get
            Return _txtLocation
        End Get
        Set(ByVal value As String)
            _txtLocation = value
        End Set
    End Property
    ''' <summary>
    ''' MeetingStartDate is a non-nullable Date, so an untouched popup reports Date.MinValue rather
    ''' than nothing; readers have to treat that value as unset.
    ''' </summary>
    Public Property MeetingStartDate() As Date
        Get
            Return _dteMeetingStartDate
        End Get
        Set(ByVal value As Date)
            _dteMeetingStartDate = value
        End Set
    End Property

    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
End Class
