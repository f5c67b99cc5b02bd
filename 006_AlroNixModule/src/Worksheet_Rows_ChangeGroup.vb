' Same flag-and-value pattern as the cost-row form, but limited to the two row groups, with no
' controlling target. It is non-persistent, so it only carries the popup's input and is never
' saved.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Bulk-edit form for work sheet rows (WorkSheet_VC.aWorkSheet_Rows_ChangeRows): a group is written
''' to the selected rows only when its Change flag is ticked. Never stored.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class Worksheet_Rows_ChangeGroup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _RowGroup1 As String
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    ''' <summary>
    ''' False by default, so RowGroup1 is left alone unless this is ticked; the flag lets an empty
    ''' value be told apart from no change.
    ''' </summary>
    Private _Change_RowGroup1 As Boolean
    Public Property Change_RowGroup1() As Boolean
        Get
            Return _Change_RowGroup1
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("Change_RowGroup1", _Change_RowGroup1, value)
        End Set
    End Property

    Private _RowGroup2 As String
    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    ''' <summary>
    ''' The RowGroup2 flag works independently of the RowGroup1 one, so either group, both or
    ''' neither can be changed in one run.
    ''' </summary>
    Private _Change_RowGroup2 As Boolean
    Public Property Change_RowGroup2() As Boolean
        Get
            Return _Change_RowGroup2
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("Change_RowGroup2", _Change_RowGroup2, value)
        End Set
    End Property
End Class
