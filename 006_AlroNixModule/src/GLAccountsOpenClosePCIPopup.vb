' Non-persistent parameter object that collects a closing year and a choice of which GL rows to
' include, with both defaults filled in at construction.
Imports AlroNix.[Module]
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()>
Public Class GLAccountsOpenClosePCIPopup
    Inherits BaseObject

    Private _YearClose As Long
    Private _GLRowsTypeSelect As eGLRowsTypeSelect

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' YearClose defaults to the year of the local machine clock (Now), not the database time that
    ''' GetSQLTime gives in the other classes. The row selection defaults to both types.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (http://documentation.devexpress.com/#Xaf/CustomDocument3146)
        YearClose = Now.Year
        GLRowsTypeSelect = eGLRowsTypeSelect.eBoth
    End Sub
    Public Property YearClose() As Long
        Get
            Return _YearClose
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("YearClose", _YearClose, value)
        End Set
    End Property
    Public Property GLRowsTypeSelect() As eGLRowsTypeSelect
        Get
            Return _GLRowsTypeSelect
        End Get
        Set(ByVal value As eGLRowsTypeSelect)
            SetPropertyValue("GLRowsTypeSelect", _GLRowsTypeSelect, value)
        End Set
    End Property
End Class
