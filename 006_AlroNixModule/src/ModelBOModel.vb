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
''' Describes one business object class and its create, read, write, delete and navigate
''' permissions. NonPersistent means these records are never written to the database.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)> _
Public Class ModelBOModel
    Inherits BaseObject

    Public Sub New(session As Session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.

        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        ' Place here your initialization code.

        MyBase.AfterConstruction()
        ' All five permissions start granted, so a new record denies nothing until a flag is
        ' cleared.
        BOModel_Create = True
        BOModel_Read = True
        BOModel_Write = True
        BOModel_Delete = True
        BOModel_Navigate = True
    End Sub
    Public Property BOModel_ID As String

    Public Property BOModel_ImageName As String
    Public Property BOModel_Caption As String
    Public Property BOModel_SISGroup1 As String
    Public Property BOModel_SISGroup2 As String
    Public Property BOModel_IsPopup As Boolean
    Public Property BOModel_NonPersistent As Boolean

    ''' <summary>
    ''' The permission flags are hidden from the UI. Users see them only through the matching image
    ''' columns, which are read-only, so changes must go through the flags.
    ''' </summary>
    <Browsable(False)> _
    Public Property BOModel_Create As Boolean

    <Browsable(False)> _
   Public Property BOModel_Read As Boolean

    <Browsable(False)> _
   Public Property BOModel_Write As Boolean

    <Browsable(False)> _
   Public Property BOModel_Delete As Boolean

    <Browsable(False)> _
Public Property BOModel_Navigate As Boolean


    <VisibleInDetailView(False)> _
     Public ReadOnly Property Image1 As sImage
        Get
            ' The image is looked up by BOModel_ImageName on every read.
            Return ImageLoader.Instance().GetImageInfo(BOModel_ImageName).Image
        End Get
    End Property
    ''' <summary>
    ''' Each permission image is recomputed from its flag on every read. The images are hidden from
    ''' detail views, so they show only in lists.
    ''' </summary>
    <VisibleInDetailView(False)> _
    Public ReadOnly Property BOModel_Create_Image As sImage
        Get
            If BOModel_Create Then
                Return ImageLoader.Instance().GetImageInfo("Action_Grant").Image
            End If
            Return ImageLoader.Instance().GetImageInfo("Action_Deny").Image
        End Get
    End Property
    <VisibleInDetailView(False)> _
    Public ReadOnly Property BOModel_Read_Image As sImage
        Get
            If BOModel_Read Then
                Return ImageLoader.Instance().GetImageInfo("Action_Grant").Image
            End If
            Return ImageLoader.Instance().GetImageInfo("Action_Deny").Image
        End Get
    End Property
    <VisibleInDetailView(False)> _
    Public ReadOnly Property BOModel_Write_Image As sImage
        Get
            If BOModel_Write Then
                Return ImageLoader.Instance().GetImageInfo("Action_Grant").Image
            End If
            Return ImageLoader.Instance().GetImageInfo("Action_Deny").Image
        End Get
    End Property
    <VisibleInDetailView(False)> _
    Public ReadOnly Property BOModel_Delete_Image As sImage
        Get
            If BOModel_Delete Then
                Return ImageLoader.Instance().GetImageInfo("Action_Grant").Image
            End If
            Return ImageLoader.Instance().GetImageInfo("Action_Deny").Image
        End Get
    End Property
    <VisibleInDetailView(False)> _
    Public ReadOnly Property BOModel_Navigate_Image As sImage
        Get
            If BOModel_Navigate Then
                Return ImageLoader.Instance().GetImageInfo("Action_Grant").Image
            End If
            Return ImageLoader.Instance().GetImageInfo("Action_Deny").Image
        End Get
    End Property
End Class
