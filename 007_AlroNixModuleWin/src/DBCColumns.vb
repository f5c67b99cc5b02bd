' Defines a persistent XPO record for one database column: its name, type and length, each held as
' a string, plus a link to the owning DBCTables record. The class is hidden from navigation and
' the UI offers no way to create it.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
Public Class DBCColumns
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Reference to the owning table record. SetPropertyValue raises change notification so XPO
    ''' tracks the new value.
    ''' </summary>
    Dim _DBCTables As DBCTables
    Public Property DBCTables() As DBCTables
        Get
            Return _DBCTables
        End Get
        Set(ByVal value As DBCTables)
            SetPropertyValue(Of DBCTables)("DBCTables", _DBCTables, value)
        End Set
    End Property
    Dim _ColumnName As String
    <Size(255)> _
    Public Property ColumnName() As String
        Get
            Return _ColumnName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ColumnName", _ColumnName, value)
        End Set
    End Property
    Dim _ColumnType As String
    <Size(255)> _
    Public Property ColumnType() As String
        Get
            Return _ColumnType
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ColumnType", _ColumnType, value)
        End Set
    End Property
    ''' <summary>
    ''' Length is kept as text, so no numeric check or arithmetic applies. It has no Size attribute,
    ''' so XPO's default string size applies.
    ''' </summary>
    Dim _ColumnLength As String
    Public Property ColumnLength() As String
        Get
            Return _ColumnLength
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ColumnLength", _ColumnLength, value)
        End Set
    End Property
End Class
