' Non-persistent popup that collects a start date and an end date for a generation run. It holds
' only these two values and is never saved.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
<DefaultClassOptions()>
<NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class StorageDateClearingPrice_GeneterateDate2Date_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _StartDate As Date
    ''' <summary>
    ''' Both dates read as Date.MinValue until they are set. The two values are independent here, so
    ''' callers receive them exactly as entered, in any order.
    ''' </summary>
    Public Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)("StartDate", _StartDate, value)
        End Set
    End Property
    Private _EndDate As Date
    Public Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)("EndDate", _EndDate, value)
        End Set
    End Property

End Class
