' Non-persistent business object carrying a single Description text; it is hidden from navigation
' and cannot be created from the UI, and validation rejects saving it while Description is empty.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions, NavigationItem(False), CreatableItem(False), NonPersistent()>
Public Class BankNoTransferPopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _Description As String
    ''' <summary>
    ''' Description is limited to 255 characters, and the required-field rule runs in the Save
    ''' context only.
    ''' </summary>
    <DevExpress.Xpo.Size(255)>
    <DevExpress.Persistent.Validation.RuleRequiredField("BankNoTransferPopup-Description", DevExpress.Persistent.Validation.DefaultContexts.Save)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

End Class
