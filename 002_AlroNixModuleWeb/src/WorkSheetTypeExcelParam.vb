' Stores one mapping from a work sheet type to a spreadsheet cell, persisted by XPO. Each setter
' passes through SetPropertyValue, which writes the backing field and raises the change notice
' that marks the row modified for the next commit.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' One cell of a work sheet type's spreadsheet form (WorkSheet_VC.SetDatatoFpSpread): the name of
''' the work sheet property (PropertiesInfo) written into the cell at XLSCellAdress.
''' </summary>
<DefaultClassOptions(), NavigationItem(False)>
Public Class WorkSheetTypeExcelParam
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _WorkSheetType As WorkSheetType
    Public Property WorkSheetType() As WorkSheetType
        Get
            Return _WorkSheetType
        End Get
        Set(ByVal value As WorkSheetType)
            SetPropertyValue(Of WorkSheetType)("WorkSheetType", _WorkSheetType, value)
        End Set
    End Property

    ''' <summary>
    ''' Both strings are stored as given: nothing here checks that the name matches a real property
    ''' or that the address is a valid cell reference.
    ''' </summary>
    Private _PropertiesInfo As String
    Public Property PropertiesInfo() As String
        Get
            Return _PropertiesInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("PropertiesInfo", _PropertiesInfo, value)
        End Set
    End Property

    Private _XLSCellAdress As String
    Public Property XLSCellAdress() As String
        Get
            Return _XLSCellAdress
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("XLSCellAdress", _XLSCellAdress, value)
        End Set
    End Property
End Class
