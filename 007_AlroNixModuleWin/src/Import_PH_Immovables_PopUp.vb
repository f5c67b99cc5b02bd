' Defines a non-persistent parameter object shown in a popup for an import: the user picks an
' import type, a file name and, for one type, customer options. Appearance rules disable FileName
' everywhere and hide Customers and CustomersFrom in the detail view whenever ImportPHType is not
' 4. Because ImportPHType posts immediately, changing it re-evaluates those rules at once.
Imports DevExpress.Persistent.BaseImpl
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports AlroNix.Module

''' <summary>
''' The "1=1" criterion is always true, so FileName stays read-only in the UI; the object is kept
''' out of navigation and cannot be created from the New action.
''' </summary>
<DefaultClassOptions, NonPersistent(), NavigationItem(False), DevExpress.Persistent.Base.CreatableItem(False), AppearanceAttribute("Import_PH_Immovables_PopUp - Disable OFileName", DevExpress.ExpressApp.ConditionalAppearance.AppearanceItemType.ViewItem, "1=1", TargetItems:="FileName", Enabled:=False)> _
<AppearanceAttribute("Import_PH_Immovables_PopUp - Hide Customers", TargetItems:="Customers", Criteria:="ImportPHType != 4", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")> _
<AppearanceAttribute("Import_PH_Immovables_PopUp - Hide CustomersFrom", TargetItems:="CustomersFrom", Criteria:="ImportPHType != 4", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")> _
Public Class Import_PH_Immovables_PopUp
    Inherits DevExpress.Persistent.BaseImpl.BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub


    Private _ImportPHType As eImportPHType

    <ImmediatePostData()> _
    Public Property ImportPHType() As eImportPHType
        Get
            Return _ImportPHType
        End Get
        Set(ByVal value As eImportPHType)
            SetPropertyValue("ImportPHType", _ImportPHType, value)
        End Set
    End Property

    Private _FileName As String
    ''' <summary>
    ''' ImmediatePostData writes editor changes to the object at once instead of waiting for the
    ''' editor to lose focus.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FileName", _FileName, value)
        End Set
    End Property

    ''' <summary>
    ''' Shown only when ImportPHType equals 4, per the class appearance rules; SetPropertyValue
    ''' raises change notification for it.
    ''' </summary>
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property


    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

End Class
