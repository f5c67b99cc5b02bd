' Persistent browser row type that declares one private job number field and otherwise has only
' what BaseObject provides.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class OfferBrowserRows
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    ' Constructors and Methods
    '------------------------------------------------------------------------------------------
    Public Sub New(ByVal session As Session)
        ' The session passed in owns the object and is used by XPO to load and save it.
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ' Fields...
    '------------------------------------------------------------------------------------------

    Private _JobNumberObjects As JobNumberObjects

End Class
