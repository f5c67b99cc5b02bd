' Non-persistent popup object that gathers an execution date and a free-text description in a
' dialog. It is hidden from navigation and from the New-object menus.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors

<DefaultClassOptions>
<NavigationItem(False)> _
<CreatableItem(False)> <NonPersistent()> _
Public Class RateDiffPopUp
    Inherits BaseObject
    
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            ' If the user never sets it, DateExecution keeps the default Date value, so code
            ' reading it cannot tell an untouched field from that date.
            SetPropertyValue("DateExecution", _DateExecution, value)

        End Set
    End Property
    Private _Description As String
    ''' <summary>
    ''' The 900-character size sets the length limit XAF applies to the description editor.
    ''' </summary>
    <SizeAttribute(900)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property


End Class
