' A non-persistent helper object whose only data is TargetYear. It has no navigation item and
' cannot be created from the UI.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()>
Public Class FixedAssetsCard_OpenYear_PopUp
    Inherits BaseObject

#Region "Constructor"

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The default is the year after the server clock's year, read through
        ' GeneralFunction.GetSQLTime, so a server year of N gives N+1.
        Me.TargetYear = GeneralFunction.GetSQLTime(Session).Year + 1
    End Sub

#End Region

#Region "Property"
    Private _TargetYear As Long
    Public Property TargetYear As Long
        Get
            Return _TargetYear
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("TargetYear", _TargetYear, value)
        End Set
    End Property

#End Region
End Class
