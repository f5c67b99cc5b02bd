' Reads and writes one user's model differences as XML in an XmlStore row of that user's XmlUser,
' found by SecuritySystem.CurrentUserId, so it works only once a user is logged on. Load applies
' the stored XML of the model's first aspect onto the model. SaveDifference writes the model's
' whole XML back, first creating the XmlUser and XmlStore rows when the user has none. Each call
' opens and disposes its own object space, so nothing is held between the two.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.Win

''' <summary>
''' Keeps each user's own changes to the application model (layouts, columns, a list's filter
''' settings) in the database: the XmlStore of the user's XmlUser (BusinessData.vb), which
''' ListViewModelManagerVC also writes for a chosen user. Read at logon, written as the program
''' closes.
''' </summary>
Public Class UserStore
    Inherits ModelDifferenceStore

    Private ReadOnly _Application As WinApplication

    Public Sub New(ByVal application As WinApplication)
        _Application = application
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return SecuritySystem.CurrentUserName
        End Get
    End Property

    Private Shared Function FindXmlUser(ByVal os As IObjectSpace) As XmlUser
        Return os.FindObject(Of XmlUser)(New DevExpress.Data.Filtering.BinaryOperator("User.Oid", SecuritySystem.CurrentUserId))
    End Function

    Public Overrides Sub Load(ByVal model As ModelApplicationBase)
        Using os As IObjectSpace = _Application.CreateObjectSpace()
            Dim _XmlUser As XmlUser = FindXmlUser(os)
            ' A user with no XmlUser row, such as one who has never saved, keeps the model
            ' unchanged.
            If _XmlUser Is Nothing Then Return
            For Each _XmlStore As XmlStore In _XmlUser.Aspects
                If _XmlStore.Aspect = model.GetAspect(0) AndAlso Not String.IsNullOrEmpty(_XmlStore.XmlData) Then model.ReadFromXml(_XmlStore.XmlData)
            Next
        End Using
    End Sub

    Public Overrides Sub SaveDifference(ByVal model As ModelApplicationBase)
        Using os As IObjectSpace = _Application.CreateObjectSpace()
            Dim _XmlUser As XmlUser = FindXmlUser(os)
            If _XmlUser Is Nothing Then
                _XmlUser = os.CreateObject(Of XmlUser)()
                _XmlUser.User = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(SecuritySystem.CurrentUserId)
            End If
            ' Only the store of the model's first aspect is written; if several match, the first
            ' one found is overwritten.
            Dim _XmlStore As XmlStore = _XmlUser.Aspects.FirstOrDefault(Function(a) a.Aspect = model.GetAspect(0))
            If _XmlStore Is Nothing Then
                _XmlStore = os.CreateObject(Of XmlStore)()
                _XmlStore.Aspect = model.GetAspect(0)
                _XmlStore.User = _XmlUser
            End If
            _XmlStore.XmlData = model.WriteToXml()
            os.CommitChanges()
        End Using
    End Sub
End Class
