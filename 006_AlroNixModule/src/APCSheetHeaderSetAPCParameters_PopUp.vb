' Non-persistent popup model holding one APCParameters choice; the clone action in APCSheetVC
' shows it in a detail view, copies the chosen parameters into the new sheet, and the accept
' handler cancels while it is empty.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions, DevExpress.Xpo.NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetHeaderSetAPCParameters_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _APCParameter As APCParameters
    Public Property APCParameter() As APCParameters
        Get
            Return _APCParameter
        End Get
        Set(ByVal value As APCParameters)
            SetPropertyValue("APCParameter", _APCParameter, value)
        End Set
    End Property


End Class
