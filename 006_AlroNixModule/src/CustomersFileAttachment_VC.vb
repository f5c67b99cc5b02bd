' Opens, in Windows Explorer, a folder for the customer that owns the current nested list, and
' creates that folder first if it is missing. The handler reads the root folder from the
' application model options and takes the customer from the list's PropertyCollectionSource master
' object. It then builds a sanitized folder name and starts explorer.exe on it. Any failure ends
' in the single Catch and is shown as a critical message box, including a missing option, a view
' of another kind or missing customer data.
Imports System
Imports DevExpress.Data.Filtering

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo

Public Class CustomersFileAttachment_VC
    Inherits DevExpress.ExpressApp.ViewController
    Public Sub New()
        '
        ' Required for Windows.Forms Class Composition Designer support
        '
        InitializeComponent()
        ' Registers the actions that InitializeComponent has just placed in components, so this
        ' call must come after it.
        RegisterActions(components)
        '
        ' Add any initialization after the InitializeComponent() call
        '
    End Sub

    Private Sub aCustomersFileAttachment_OpenDefaultFolder_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCustomersFileAttachment_OpenDefaultFolder.Execute
        Try
            Dim DefaultFolder As String = TryCast(Application.Model.Options, IModelOptionsExtender).DefaultCustomersFileFolder
            Dim Customer As Customers = TryCast(TryCast(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, PropertyCollectionSource).MasterObject, Customers)
            If Customer Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim NewFolderName As String = ""
            ' Names up to 12 characters are used whole, and longer ones keep only their first 12.
            ' For example, 'Example Trading Ltd' (19 chars) becomes 'Example Trad' after
            ' Remove(12, 7).
            If Customer.FullName.Length < 13 Then
                NewFolderName = Customer.FullName & " " & Customer.Address1.City & " " & Customer.CustomerNumber
            Else
                NewFolderName = Customer.FullName.Remove(12, (Customer.FullName.Length - 12)) & " " & Customer.Address1.City & " " & Customer.CustomerNumber
            End If
            For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
                NewFolderName = NewFolderName.Replace(c, "_"c)
            Next
            ' DefaultFolder is joined to the name by plain concatenation, so it must end with a
            ' path separator for the name to become a subfolder.
            If System.IO.Directory.Exists(DefaultFolder & NewFolderName) Then
                Process.Start("explorer.exe", DefaultFolder & NewFolderName)
            Else
                System.IO.Directory.CreateDirectory(DefaultFolder & NewFolderName)
                Process.Start("explorer.exe", DefaultFolder & NewFolderName) 
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub
End Class
