' Maps each row of the vv_RegistryBankTransferPrepareName table or view to an object holding a
' string key and a BankPrepareName value, loaded through the XPO Session given to the constructor,
' and keeps this type out of XAF navigation and New menus.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<NavigationItem(False)>
<CreatableItem(False)>
<Persistent("vv_RegistryBankTransferPrepareName")>
Public Class GLBankPrepareNameGroup
    Inherits XPLiteObject
    ''' <summary>
    ''' XPO calls this constructor when it loads rows, so the session has to reach the base class.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Private _Oid As String
    ''' <summary>
    ''' Oid is the key XPO uses to identify each row.
    ''' </summary>
    <Key(True)>
    <Persistent("Oid")>
    Public Property Oid() As String
        Get
            Return _Oid
        End Get
        Set(Value As String)
            _Oid = Value
        End Set
    End Property
    Private _BankPrepareName As String
    <Persistent("BankPrepareName")>
    Public Property BankPrepareName() As String
        Get
            Return _BankPrepareName
        End Get
        Set(Value As String)
            _BankPrepareName = Value
        End Set
    End Property
End Class
