' Non-persistent object, so it is never stored in the database. It carries only a description of
' unlimited length and is hidden from navigation and from direct creation.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions, NonPersistent> _
<CreatableItem(False), NavigationItem(False)> _
Public Class ProjectNewEvents
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
    Private _Description As String
    ''' <summary>
    ''' Unlimited size only affects mapping, which this class does not have.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
End Class
