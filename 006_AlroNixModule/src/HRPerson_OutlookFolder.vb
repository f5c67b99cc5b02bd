' Stores one mailbox folder reference for an HRPerson as a persistent XPO record. It keeps the
' folder's path and entry identifier as text and links them to the person. Each setter goes
' through SetPropertyValue, so every change is tracked for saving.
Imports System
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' With DeferredDeletion off, deleting a record removes its row at once instead of only marking it
''' as deleted.
''' </summary>
<DefaultClassOptions()>
<DeferredDeletion(False)>
<NavigationItem(False), CreatableItem(False)>
Public Class HRPerson_OutlookFolder
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Private _folderPath As String
    ''' <summary>
    ''' Size(255) caps the column at 255 characters, so a longer path cannot be stored in full.
    ''' </summary>
    <Size(255)>
    Public Property FolderPath As String
        Get
            Return _folderPath
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FolderPath", _folderPath, value)
        End Set
    End Property
    Private _entryID As String
    ''' <summary>
    ''' The entry identifier has the same 255-character column limit.
    ''' </summary>
    <Size(255)>
    Public Property EntryID As String
        Get
            Return _entryID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("EntryID", _entryID, value)
        End Set
    End Property

    Private _hrPerson As HRPerson
    Public Property HRPerson As HRPerson
        Get
            Return _hrPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPerson", _hrPerson, value)
        End Set
    End Property
End Class
