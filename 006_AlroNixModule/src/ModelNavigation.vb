Imports System

Imports DevExpress.ExpressApp.Utils
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports sImage = System.Drawing.Image

' Because the architecture of the persistent classes match the database design and could be easily exposed,
' these classes contain a minimum business logic essential for normal operation. 
' Any order-specific logic, or a logic which could make an impact on the business logic of other modules, 
' should be implemented in a separate module, which is just following the business logic.

''' <summary>
''' Stored navigation tree node, with the hierarchy kept through Parent. DeferredDeletion(False)
''' makes deletes remove rows instead of marking them, so a rebuild leaves no leftover nodes.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
Public Class ModelNavigation
    Inherits HCategory

    Public Sub New(session As Session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.

        MyBase.New(session)
        ' This default applies to new objects. A loaded object receives its stored value
        ' afterwards.
        Navigation_Enabled = True
    End Sub
    Public Overrides Sub AfterConstruction()
        ' Place here your initialization code.

        MyBase.AfterConstruction()
    End Sub
    <Browsable(False)> _
    Public Property MasterKey As Guid

    Public Property Navigation_Caption As String

    <Browsable(False)> _
    Public Property Navigation_ImageName As String
    Public Property Navigation_Enabled As Boolean

    <Browsable(False)> _
    Public Property Index As Long
   
    <VisibleInDetailView(False)> _
     Public ReadOnly Property Image1 As sImage
        Get
            ' The image is looked up by Navigation_ImageName on every read.
            Return ImageLoader.Instance().GetImageInfo(Navigation_ImageName).Image
        End Get
    End Property
    <VisibleInDetailView(False)> _
     Public ReadOnly Property ImageDeny As sImage
        Get
            ' Returns the grant image while Navigation_Enabled is True, otherwise the deny image.
            If Navigation_Enabled Then
                Return ImageLoader.Instance().GetImageInfo("Action_Grant").Image
            End If
            Return ImageLoader.Instance().GetImageInfo("Action_Deny").Image
        End Get
    End Property
End Class
