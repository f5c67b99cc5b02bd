' Holds one StoragePDAParameters reference bound to a session, and reports changes to it through
' SetPropertyValue so that editors bound to the property are notified.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation


''' <summary>
''' Non-persistent holder that is never written to the database. It only carries
''' StoragePDAParameters into a pop-up form.
''' </summary>
<DefaultClassOptions()>
<NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class GenerateStorageInPDALocationCollection
    Inherits BaseObject
    ''' <summary>
    ''' The session goes straight to BaseObject, and no other setup happens here or in
    ''' AfterConstruction.
    ''' </summary>
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _StoragePDAParameters As StoragePDAParameters
    Public Property StoragePDAParameters() As StoragePDAParameters
        Get
            Return _StoragePDAParameters
        End Get
        Set(value As StoragePDAParameters)
            ' SetPropertyValue writes the backing field and raises the change notification; the
            ' string must match the property name, or bound views will not see the change.
            SetPropertyValue(Of StoragePDAParameters)("StoragePDAParameters", _StoragePDAParameters, value)
        End Set
    End Property

End Class
