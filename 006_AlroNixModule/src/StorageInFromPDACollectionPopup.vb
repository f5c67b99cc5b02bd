Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security
Imports System
Imports DevExpress.Data.Filtering
''' <summary>
''' Non-persistent popup object that the warehouse user fills to choose the storage for goods
''' received from handheld devices. It is kept out of navigation and cannot be created from the UI.
''' </summary>
<DefaultClassOptions()>
<NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class StorageInFromPDACollectionPopup
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction() ' Place here your initialization code.
    End Sub
    '_Storage
    '_______________________________________
    Dim _Storage As Storage
    ''' <summary>
    ''' Validation in the Save context rejects the object while no storage is chosen.
    ''' </summary>
    <RuleRequiredField("StorageInFromPDACollectionPopup-Storage", DefaultContexts.Save)>
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("Storage", _Storage, value)
        End Set
    End Property
    '_______________________________________
End Class
