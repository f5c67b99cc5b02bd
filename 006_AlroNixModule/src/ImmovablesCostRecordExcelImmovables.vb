' Persistent link row that ties one ImmovablesCostRecordExcel to one Immovables, so an Excel
' record can list the immovables it covers.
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
Public Class ImmovablesCostRecordExcelImmovables
    Inherits BaseObject

    Private _ImmovablesCostRecordExcel As ImmovablesCostRecordExcel
    Private _Immovables As Immovables

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    ''' <summary>
    ''' The association name must match the collection side on ImmovablesCostRecordExcel.
    ''' SetPropertyValue also keeps that collection and change tracking in step.
    ''' </summary>
    <Association("ImmovablesCostRecordExcel-ImmovablesCostRecordExcelImmovables", GetType(ImmovablesCostRecordExcel))>
    Public Property ImmovablesCostRecordExcel As ImmovablesCostRecordExcel
        Get
            Return _ImmovablesCostRecordExcel
        End Get
        Set(ByVal value As ImmovablesCostRecordExcel)
            SetPropertyValue(Of ImmovablesCostRecordExcel)("ImmovablesCostRecordExcel", _ImmovablesCostRecordExcel, value)
        End Set
    End Property
    ''' <summary>
    ''' A plain reference without an association, so Immovables has no back-collection of these
    ''' rows.
    ''' </summary>
    Public Property Immovables As Immovables
        Get
            Return _Immovables
        End Get
        Set(ByVal value As Immovables)
            SetPropertyValue(Of Immovables)("Immovables", _Immovables, value)
        End Set
    End Property
End Class
