' Persistent filter record that pairs a target type, stored as its full name, with a criteria
' string and a display name, FilterName. ObjectType is a computed view of ObjectTypeName, and the
' criteria editor reads it through CriteriaOptions, so changing the type resets the criteria.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Editors
Imports System.Reflection
Imports DevExpress.Persistent.Validation

<DefaultProperty("FilterName")> _
Public Class ViewFilterObject
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ObjectTypeName As String
    <MemberDesignTimeVisibility(False)> _
    Public Property ObjectTypeName() As String
        Get
            Return _ObjectTypeName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ObjectTypeName", _ObjectTypeName, value)
        End Set
    End Property
    ''' <summary>
    ''' Not stored; resolved through XafTypesInfo from ObjectTypeName, and Nothing when no name is
    ''' set.
    ''' </summary>
    <NonPersistent()> _
    <MemberDesignTimeVisibility(False)> _
    Public Property ObjectType() As Type
        Get
            If Not (ObjectTypeName Is Nothing) Then
                Return XafTypesInfo.Instance.FindTypeInfo(ObjectTypeName).Type
            End If
            Return Nothing
        End Get
        Set(ByVal value As Type)
            ' Stores the type's FullName, and a failed change restores the old name. Every
            ' assignment, even of the same type, then clears Criteria.
            Dim typeName As String = If(value Is Nothing, Nothing, value.FullName)
            Dim oldTypeName As String = ObjectTypeName
            Try
                If Not (typeName = ObjectTypeName) Then
                    ObjectTypeName = typeName
                End If
            Catch ex As Exception
                ObjectTypeName = oldTypeName
            End Try
            Criteria = String.Empty
        End Set
    End Property
    Private _Criteria As String
    ''' <summary>
    ''' The criteria string is edited against the type named by ObjectType, which is why that setter
    ''' empties it.
    ''' </summary>
    <CriteriaOptions("ObjectType")> _
    Public Property Criteria() As String
        Get
            Return _Criteria
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Criteria", _Criteria, Value)
        End Set
    End Property

    Private _FilterName As String
    Public Property FilterName() As String
        Get
            Return _FilterName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FilterName", _FilterName, value)
        End Set
    End Property
End Class
