Imports System
Imports System.Reflection
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.DC
''' <summary>
''' Applies once per class and is inherited by subclasses. Both values stay zero unless one of the constructors with
''' arguments sets them.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)> _
Public Class BatchCreationOptionsAttribute
    Inherits Attribute
    Private _objectsCount As Long
    Private _commitInterval As Long
    Public Sub New()
    End Sub
    Public Sub New(ByVal objectsCount As Long)
        _objectsCount = objectsCount
    End Sub
    ''' <summary>
    ''' This overload also sets the commit interval. The one-argument form leaves it zero.
    ''' </summary>
    Public Sub New(ByVal objectsCount As Long, ByVal commitInterval As Integer)
        _objectsCount = objectsCount
        _commitInterval = commitInterval
    End Sub
    Public ReadOnly Property ObjectsCount() As Long
        Get
            Return _objectsCount
        End Get
    End Property
    Public ReadOnly Property CommitInterval() As Long
        Get
            Return _commitInterval
        End Get
    End Property
End Class
