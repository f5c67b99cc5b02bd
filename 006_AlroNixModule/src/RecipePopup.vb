' Non-persistent popup model offering two text values, RowGroup1 and RowGroup2, each paired with a
' Boolean flag that starts False. Its auto-implemented properties hold values only in memory and
' raise no change notification.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions, NonPersistent(), NavigationItem(False), CreatableItem(False)> _
Partial Public Class RecipePopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Property RowGroup1 As String

    ''' <summary>
    ''' Starts False, so RowGroup1 counts as unchanged until this flag is set.
    ''' </summary>
    Property Change_RowGroup1 As Boolean = False

    Property RowGroup2 As String

    ''' <summary>
    ''' Starts False, so RowGroup2 counts as unchanged until this flag is set.
    ''' </summary>
    Property Change_RowGroup2 As Boolean = False

End Class
