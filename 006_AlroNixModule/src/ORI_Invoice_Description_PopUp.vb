' Carries a single free-text description entered in a dialog. The object is non-persistent, hidden
' from navigation and not user-creatable, so it exists only in memory for the view that shows it.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
<NonPersistent()> _
Public Class ORI_Invoice_Description_PopUp
    Inherits BaseObject
    ' Inherits BaseObject' in v15.1.4+
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ' Fields...
    Private _Description As String
    ''' <summary>
    ''' Size(-1) removes the length limit, so long multi-line text is kept without truncation.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

End Class
