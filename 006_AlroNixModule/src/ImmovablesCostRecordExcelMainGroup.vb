' Persistent row that attaches a cost record main group to an ImmovablesCostRecordExcel. It
' carries a flag saying whether that group is used in the Excel output. New rows start with the
' flag on, so every attached group is included until it is switched off.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl
Imports System.Data.SqlClient
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class ImmovablesCostRecordExcelMainGroup
    Inherits BaseObject

    Private _ImmovablesCostRecordMainGroup As ImmovablesCostRecordMainGroup
    Private _IsUseInExcel As Boolean
    Private _ImmovablesCostRecordExcel As ImmovablesCostRecordExcel

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only for newly created objects, so loaded rows keep their stored
        ' flag.
        Me.IsUseInExcel = True
    End Sub
    ''' <summary>
    ''' This association name is the key shared with the collection on ImmovablesCostRecordExcel;
    ''' both ends must use the identical string.
    ''' </summary>
    <Association("ImmovablesCostRecordMainGroup-ImmovablesCostRecordExcel", GetType(ImmovablesCostRecordExcel))>
    Public Property ImmovablesCostRecordExcel As ImmovablesCostRecordExcel
        Get
            Return _ImmovablesCostRecordExcel
        End Get
        Set(ByVal value As ImmovablesCostRecordExcel)
            SetPropertyValue(Of ImmovablesCostRecordExcel)("ImmovablesCostRecordExcel", _ImmovablesCostRecordExcel, value)
        End Set
    End Property
    ''' <summary>
    ''' A plain reference without an association, so the main group holds no collection of these
    ''' rows.
    ''' </summary>
    Public Property ImmovablesCostRecordMainGroup As ImmovablesCostRecordMainGroup
        Get
            Return _ImmovablesCostRecordMainGroup
        End Get
        Set(ByVal value As ImmovablesCostRecordMainGroup)
            SetPropertyValue(Of ImmovablesCostRecordMainGroup)("ImmovablesCostRecordMainGroup", _ImmovablesCostRecordMainGroup, value)
        End Set
    End Property
    ''' <summary>
    ''' Setting this through SetPropertyValue raises change notification, so views and the object
    ''' space notice the toggle.
    ''' </summary>
    Public Property IsUseInExcel As Boolean
        Get
            Return _IsUseInExcel
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsUseInExcel", _IsUseInExcel, value)
        End Set
    End Property

End Class
