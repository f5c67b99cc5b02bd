' Extends Customers with a default flag, public land address lines, and administrator contact
' fields. It also holds RabbitMQ connection settings. The password and body code are stored
' through the Encryption value converter. DefaultCustomerBankAccounts scans the inherited
' CustomerBankAccounts collection for an account flagged IsDefault, tying this record to the
' accounts defined in CustomerBankAccounts.
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo


<DefaultClassOptions(), NavigationItem("Customers"), _
DefaultProperty("Name")> _
Public Class CustomersFrom
    Inherits Customers
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only for newly created objects, so new records start non-default
        ' while loaded ones keep their stored flag.
        IsDefault = False
    End Sub
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Property IsDefault() As Boolean
        Get
            Return fIsDefault
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsDefault", fIsDefault, value)
        End Set
    End Property
    Private fIsDefault As Boolean

    Public Property PublicLandAddress1() As String
        Get
            Return fPublicLandAddress1
        End Get
        Set(value As String)
            SetPropertyValue("PublicLandAddress1", fPublicLandAddress1, value)
        End Set
    End Property
    Private fPublicLandAddress1 As String

    Public Property PublicLandAddress2() As String
        Get
            Return fPublicLandAddress2
        End Get
        Set(value As String)
            SetPropertyValue("PublicLandAddress2", fPublicLandAddress2, value)
        End Set
    End Property
    Private fPublicLandAddress2 As String

    Public Property AdministratorName() As String
        Get
            Return fAdministratorName
        End Get
        Set(value As String)
            SetPropertyValue("AdministratorName", fAdministratorName, value)
        End Set
    End Property
    Private fAdministratorName As String

    Public Property AdministratorPhoneNumber() As String
        Get
            Return fAdministratorPhoneNumber
        End Get
        Set(value As String)
            SetPropertyValue("AdministratorPhoneNumber", fAdministratorPhoneNumber, value)
        End Set
    End Property
    Private fAdministratorPhoneNumber As String

#Region "RabbitMQ"
    Public Property RabbitMQServerAddress() As String
        Get
            Return fRabbitMQServerAddress
        End Get
        Set(value As String)
            SetPropertyValue("RabbitMQServerAddress", fRabbitMQServerAddress, value)
        End Set
    End Property
    Private fRabbitMQServerAddress As String

    Public Property RabbitMQServerUser() As String
        Get
            Return fRabbitMQServerUser
        End Get
        Set(value As String)
            SetPropertyValue("RabbitMQServerUser", fRabbitMQServerUser, value)
        End Set
    End Property
    Private fRabbitMQServerUser As String

    ''' <summary>
    ''' The Encryption converter transforms the value between the property and the database column.
    ''' PasswordPropertyText masks the value in editors.
    ''' </summary>
    <ValueConverter(GetType(Encryption))> _
    <PasswordPropertyText(True)> _
    Public Property RabbitMQServerPassword() As String
        Get
            Return fRabbitMQServerPassword
        End Get
        Set(value As String)
            SetPropertyValue("RabbitMQServerPassword", fRabbitMQServerPassword, value)
        End Set
    End Property
    Private fRabbitMQServerPassword As String

    ''' <summary>
    ''' This value also passes through the Encryption converter, but it has no password masking, so
    ''' editors show it in plain form.
    ''' </summary>
    <ValueConverter(GetType(Encryption))> _
    Public Property RabbitMQBodyEncryptCode() As String
        Get
            Return fRabbitMQBodyEncryptCode
        End Get
        Set(value As String)
            SetPropertyValue("RabbitMQBodyEncryptCode", fRabbitMQBodyEncryptCode, value)
        End Set
    End Property
    Private fRabbitMQBodyEncryptCode As String
#End Region
    ''' <summary>
    ''' Computed on each read, not stored. Returns Nothing when the owner has no accounts or none is
    ''' flagged.
    ''' </summary>
    Public ReadOnly Property DefaultCustomerBankAccounts() As CustomerBankAccounts
        Get
            Dim _CustomerBankAccounts As CustomerBankAccounts = Nothing
            DefaultCustomerBankAccounts = Nothing
            ' The loop never exits early, so the last flagged account wins. For example, with A
            ' (default), B, and C (default), the result is C.
            For Each _CustomerBankAccounts In CustomerBankAccounts
                If _CustomerBankAccounts.IsDefault Then
                    DefaultCustomerBankAccounts = _CustomerBankAccounts
                End If
            Next _CustomerBankAccounts
        End Get
    End Property

End Class
