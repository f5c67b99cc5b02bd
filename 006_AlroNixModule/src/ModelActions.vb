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
''' Describes one action and whether it is enabled. NonPersistent means these records live only in
''' memory and are never written to the database.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()> _
Public Class ModelActions
    Inherits BaseObject

    Public Sub New(session As Session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.

        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        ' Place here your initialization code.

        MyBase.AfterConstruction()

        ' New records start enabled, so an action counts as granted until Action_Enabled is
        ' cleared.
        Action_Enabled = True
    End Sub

    Public Property Action_ID As String

    Public Property Action_ImageName As String
    Public Property Action_Controller As String
    Public Property Action_Caption As String
    Public Property Action_SISGroup1 As String
    Public Property Action_SISGroup2 As String

    <Browsable(False)> _
    Public Property Action_Enabled As Boolean

    <VisibleInDetailView(False)> _
     Public ReadOnly Property Image1 As sImage
        Get
            ' The image is looked up by Action_ImageName on every read; nothing is cached here.
            Return ImageLoader.Instance().GetImageInfo(Action_ImageName).Image
        End Get
    End Property

    <VisibleInDetailView(False)> _
    Public ReadOnly Property Action_Enabled_Image As sImage
        Get
            If Action_Enabled Then
                Return ImageLoader.Instance().GetImageInfo("Action_Grant").Image
            End If
            Return ImageLoader.Instance().GetImageInfo("Action_Deny").Image
        End Get
    End Property
End Class
