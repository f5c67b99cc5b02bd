' Non-persistent popup that only collects one average price value from the user, and it is never
' stored.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent()>
Public Class SetSIRPrice_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _AveragePriceInHUF As Double
    ''' <summary>
    ''' An untouched Double reads as 0, so a caller cannot tell an entered zero from no entry.
    ''' </summary>
    Public Property AveragePriceInHUF() As Double
        Get
            Return _AveragePriceInHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AveragePriceInHUF", _AveragePriceInHUF, value)
        End Set
    End Property

End Class
