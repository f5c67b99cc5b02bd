' Defines non-persistent input for building an RTF document. A header holds the export type, file
' name and target folder, plus a plain list of info and value row pairs. The rows sit in an
' in-memory List rather than an association, so rows are not saved and are not linked back to the
' header automatically.
Imports System
Imports System.Collections.Generic

Imports DevExpress.Xpo

Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions>
<NavigationItem(False)>
<NonPersistent>
<CreatableItem(False)>
Public Class RTFDocumentsCreatorHeader
    Inherits BaseObject
    Private _RTFDocumentsCreatorRows As IList(Of RTFDocumentsCreatorRows)

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The list exists only once this has run; before that the property returns Nothing.
        _RTFDocumentsCreatorRows = New List(Of RTFDocumentsCreatorRows)
    End Sub
    Property RTFExportFileType As eRTFExportFileType
    <Size(255)>
    Property FileName As String
    ''' <summary>
    ''' The lookup offers only BusinessDirectory objects whose IsFolder is true.
    ''' </summary>
    <DataSourceCriteria("IsFolder=True")>
    Property BusinessDirectory As BusinessDirectory
    Public ReadOnly Property RTFDocumentsCreatorRows As IList(Of RTFDocumentsCreatorRows)
        Get
            Return _RTFDocumentsCreatorRows
        End Get
    End Property
End Class

<DefaultClassOptions>
<NavigationItem(False)>
<NonPersistent>
<CreatableItem(False)>
Public Class RTFDocumentsCreatorRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Property RTFDocumentsCreatorHeader As RTFDocumentsCreatorHeader
    Property InfoString As String
    Property ValueString As String
End Class
