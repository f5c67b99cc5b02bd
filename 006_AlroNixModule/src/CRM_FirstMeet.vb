' Holds the list of ways a first meeting with a lead can happen, shown under the CRM navigation
' group with ShortName as each entry's display text. CRM_Leads offers only entries whose Active
' flag is True when a user picks a first meeting for a lead.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NavigationItem("CRM"), DefaultProperty("ShortName")> _
Public Class CRM_FirstMeet
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#Region "Rövid név"
    ''' <summary>
    ''' Rövid név 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            ' ShortName is the display text in pickers and lists, so renaming an entry changes how
            ' every lead that refers to it shows the value.
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property
    Dim _ShortName As String
#End Region

#Region "Active"
    ''' <summary>
    ''' Active 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("Active", _Active, Value)
        End Set
    End Property
    ''' <summary>
    ''' New entries start out active. Clearing this hides the entry from the lead picker, but leads
    ''' that already point to it keep the reference.
    ''' </summary>
    Dim _Active As Boolean = True
#End Region

#Region "Default for business"
    ''' <summary>
    ''' Default for business 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DefaultforBusiness() As Boolean
        Get
            Return _DefaultforBusiness
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("DefaultforBusiness", _DefaultforBusiness, Value)
        End Set
    End Property
    ''' <summary>
    ''' New entries start with DefaultforBusiness set to False.
    ''' </summary>
    Dim _DefaultforBusiness As Boolean = False
#End Region


End Class
