' Two small classes. StorageComputedInfo is a persistent holder for a single text value.
' Installation_ChangeGroups_PopUp is the non-persistent dialog object that InstallationVC creates,
' prefills from the first selected row and then reads in Execute. It carries the two new group
' values plus one flag per group, and each flag decides whether that group is written to the
' selected rows.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class StorageComputedInfo
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _InfoString As String
    ''' <summary>
    ''' There is no Size attribute, so XPO gives this column its default string length, unlike the
    ''' unlimited InfoString in ProductFinderInfo.
    ''' </summary>
    Public Property InfoString() As String
        Get
            Return _InfoString
        End Get
        Set(ByVal value As String)
            SetPropertyValue("InfoString", _InfoString, value)
        End Set
    End Property

End Class

''' <summary>
''' NonPersistent means the dialog object is never stored and exists only in the object space
''' created for the popup.
''' </summary>
<NonPersistent()> _
<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class Installation_ChangeGroups_PopUp
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Both flags start True, so unless the user clears one, the dialog overwrites both groups
        ' on every selected row, even when the dialog value is empty.
        Change_RowGroup1 = True
        Change_RowGroup2 = True
    End Sub

    Private _RowGroup1 As String
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Private _RowGroup2 As String
    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Private _Change_RowGroup1 As Boolean
    Public Property Change_RowGroup1() As Boolean
        Get
            Return _Change_RowGroup1
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Change_RowGroup1", _Change_RowGroup1, value)
        End Set
    End Property

    Private _Change_RowGroup2 As Boolean
    Public Property Change_RowGroup2() As Boolean
        Get
            Return _Change_RowGroup2
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Change_RowGroup2", _Change_RowGroup2, value)
        End Set
    End Property

End Class
