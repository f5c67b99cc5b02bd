' Defines a non-persistent object used as a popup to collect a unit price with a main group and a
' group. The group lookup is filtered to groups whose ImmovablesCostRecordMainGroup matches the
' main group chosen on the same object. SetPropertyValue raises change notifications under each
' public property name.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC

''' <summary>
''' NonPersistent means no table is stored; NavigationItem(False) and CreatableItem(False) keep the
''' class out of navigation and new-object menus.
''' </summary>
<DefaultClassOptions()>
<NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class SetUnitPrice_PopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' Place your initialization code here (http://documentation.devexpress.com/#Xaf/CustomDocument2834).
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code (http://documentation.devexpress.com/#Xaf/CustomDocument2834).
    End Sub
    Private _ImmovablesCostRecordMainGroup As ImmovablesCostRecordMainGroup
    Public Property ImmovablesCostRecordExcelMainGroup As ImmovablesCostRecordMainGroup
        Get
            Return _ImmovablesCostRecordMainGroup
        End Get
        Set(value As ImmovablesCostRecordMainGroup)
            ' The property name here differs from the backing field's, and this public name is
            ' what the criteria on the group property refers to.
            SetPropertyValue("ImmovablesCostRecordExcelMainGroup", _ImmovablesCostRecordMainGroup, value)
        End Set
    End Property
    Private _ImmovablesCostRecordGroup As ImmovablesCostRecordGroup
    <DataSourceCriteria("ImmovablesCostRecordMainGroup='@This.ImmovablesCostRecordExcelMainGroup'")>
    Public Property ImmovablesCostRecordGroup As ImmovablesCostRecordGroup
        Get
            Return _ImmovablesCostRecordGroup
        End Get
        Set(value As ImmovablesCostRecordGroup)
            SetPropertyValue("ImmovablesCostRecordGroup", _ImmovablesCostRecordGroup, value)
        End Set
    End Property
    Private _UnitPrice As Double
    Public Property UnitPrice As Double
        Get
            Return _UnitPrice
        End Get
        Set(value As Double)
            SetPropertyValue("UnitPrice", _UnitPrice, value)
        End Set
    End Property
End Class
