' Persistent object that is hidden from navigation, creation and property browsing and holds one
' numeric property.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions _
 , NavigationItem(False) _
 , CreatableItem(False) _
 , System.ComponentModel.Browsable(False) _
> _
Public Class PartnerConnectionInfoDetailView
	Inherits DevExpress.Persistent.BaseImpl.BaseObject
	''' <summary>
	''' Constructor for Xpo/DataSet
	''' </summary>
	''' <param name="session"></param>
	''' <remarks></remarks>
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' ObjectSpace Method
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _a As Long
    Public Property a() As Long
        Get
            Return _a
        End Get
        Set(ByVal value As Long)
            ' The setter writes the field directly rather than through SetPropertyValue, so no
            ' change notification is raised.
            _a = value
        End Set
    End Property
End Class
