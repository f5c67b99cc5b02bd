' Keeps edit locks as LockingObject rows, one per locked object, each named by the object's type
' name, a dash and its key. LockObject inserts and commits such a row, then reports success only
' if it can find that row again in the same unit of work. The unique index on TableName makes a
' second lock on the same name fail at commit, and that failure is caught and reported as False.
' UnLockObject deletes the row matching name, user and key, and ReleaseAllLocking deletes every
' row of one user. All three commit through the unit of work the caller passes in.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering

Public Module LockingModule
    ''' <summary>
    ''' Returns True when the lock row was written and then found again. Any exception, including a
    ''' duplicate TableName at commit, yields False. If the row cannot be found again, the function
    ''' ends without a Return, which also yields False.
    ''' </summary>
    Public Function LockObject(_Paramuow As UnitOfWork, _ParamObjectType As Type, _ParamObjectKey As String, _ParamUser As DevExpress.Persistent.BaseImpl.User) As Boolean
        Try
            ' For type Phones and key "42" the name is "Phones-42"; this string is what the unique
            ' index compares.
            Dim _TableName As String = _ParamObjectType.Name & "-" & _ParamObjectKey
            Dim _LockingObject As New LockingObject(_Paramuow)
            _LockingObject.TableName = _TableName
            ' The user is loaded again through this unit of work so that the reference belongs to
            ' the same session as the new row.
            _LockingObject.User = _Paramuow.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_ParamUser.Oid)
            _LockingObject.ObjectKey = _ParamObjectKey
            _LockingObject.ObjectType = _ParamObjectType
            _LockingObject.ObjectCreated = Now()
            _LockingObject.SessionCreated = _Paramuow.ToString()
            _Paramuow.CommitChanges()

            ' Looks the row up by name, by user and by the same SessionCreated text written above;
            ' InTransaction lets the search see this unit of work's own changes.
            _LockingObject = _Paramuow.FindObject(Of LockingObject)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("TableName=? and User=? and SessionCreated=?", _TableName, _Paramuow.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_ParamUser.Oid), _Paramuow.ToString()))
            If _LockingObject IsNot Nothing Then Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function UnLockObject(_Paramuow As UnitOfWork, _ParamObjectType As Type, _ParamObjectKey As String, _ParamUser As DevExpress.Persistent.BaseImpl.User) As Boolean
        Dim _TableName As String = _ParamObjectType.Name & "-" & _ParamObjectKey
        Dim _LockingObject As LockingObject

        ' Because the match includes the user, a lock held by another user is left in place.
        _LockingObject = _Paramuow.FindObject(Of LockingObject)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("TableName=? AND User=? AND ObjectKey=?", _TableName, _Paramuow.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_ParamUser.Oid), _ParamObjectKey))

        If _LockingObject IsNot Nothing Then
            _Paramuow.Delete(_LockingObject)
            _Paramuow.CommitChanges()
        End If
    End Function

    Public Function ReleaseAllLocking(_Paramuow As UnitOfWork, _Paramuser As DevExpress.Persistent.BaseImpl.User) As Boolean
        ' Selects every lock row of the user, whatever object each row names.
        Dim _LockingObject As New XPCollection(Of LockingObject)(_Paramuow, CriteriaOperator.Parse("User.Oid=?", _Paramuser.Oid))
        Dim Result As Boolean = False
        Try

            _Paramuow.Delete(_LockingObject)
            _Paramuow.CommitChanges()

            ' Reads the rows again after the commit; the result is True only when none remain.
            _LockingObject = New XPCollection(Of LockingObject)(_Paramuow, CriteriaOperator.Parse("User.Oid=?", _Paramuser.Oid))
            If _LockingObject.Count = 0 Then Result = True

        Catch ex As Exception
            Result = False
        End Try

        Return Result

    End Function

End Module

''' <summary>
''' Deferred deletion is off, so deleting a lock removes its row instead of keeping it as a
''' marked-deleted record.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class LockingObject
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Private _TableName As String
    ''' <summary>
    ''' Unique index: at most one lock can be stored for each type-and-key name.
    ''' </summary>
    <Size(255)>
    <Indexed(Unique:=True)>
    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("TableName", _TableName, value)
        End Set
    End Property


    Private _User As User
    Public Property User() As User
        Get
            Return _User
        End Get
        Set(ByVal value As User)
            SetPropertyValue("User", _User, value)
        End Set
    End Property


    Private _ObjectType As Type
    Public Property ObjectType() As Type
        Get
            Return _ObjectType
        End Get
        Set(ByVal value As Type)
            SetPropertyValue("ObjectType", _ObjectType, value)
        End Set
    End Property


    Private _ObjectKey As String
    Public Property ObjectKey() As String
        Get
            Return _ObjectKey
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ObjectKey", _ObjectKey, value)
        End Set
    End Property


    Private _ObjectCreated As Date
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property


    ''' <summary>
    ''' Holds the unit of work's ToString text, which LockObject uses to find its own row again.
    ''' </summary>
    Private _SessionCreated As String
    <Size(SizeAttribute.Unlimited)>
    Public Property SessionCreated() As String
        Get
            Return _SessionCreated
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SessionCreated", _SessionCreated, value)
        End Set
    End Property

End Class
