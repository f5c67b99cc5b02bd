' Adds photo handling to the APCSheetReviewHeader screens. One action loads any number of image
' files into new photo rows for the current header, and another writes a selected photo to the
' temp folder and opens it with the associated program. Progress is announced through InitWork,
' DoWork and FinalWork, raised in that order. While the nested photos or review-rows list is
' active, the standard link/unlink, clone and new-object commands are off, and they are switched
' back on when the view deactivates.
Imports System.Windows.Forms
Imports System.IO
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Partial Public Class APCSheetReviewHeader_VC
    Inherits ViewController

    ''' <summary>
    ''' InitWork gives the progress range as minimum, step and maximum, DoWork marks one step, and
    ''' FinalWork closes the run.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)

    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The controllers stay off until OnDeactivated sets the same key back to True, so both
        ' methods must check the same view ids.
        If (Me.View.Id = "APCSheetReviewHeader_APCSheetReviewHeaderPhotos_ListView") Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)

        End If
        If (Me.View.Id = "APCSheetReviewHeader_APCSheetReviewRows_ListView") Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)

        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If (Me.View.Id = "APCSheetReviewHeader_APCSheetReviewHeaderPhotos_ListView") Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)

        End If
        If (Me.View.Id = "APCSheetReviewHeader_APCSheetReviewRows_ListView") Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)

        End If
    End Sub
    Private Sub aAPCSheetReviewHeaderPhotos_AddPhotos_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aAPCSheetReviewHeaderPhotos_AddPhotos.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The header is taken from the nested list's PropertyCollectionSource. If it is not an
        ' APCSheetReviewHeader, nothing is added.
        Dim _MasterObject As APCSheetReviewHeader = _
            TryCast(TryCast(TryCast(Me.View, DevExpress.ExpressApp.ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetReviewHeader)

        If _MasterObject IsNot Nothing Then
            Try
                Dim _OpenFileDialog As New System.Windows.Forms.OpenFileDialog()
                With _OpenFileDialog
                    .Filter = "JPG file (.jpg)|*.jpg|BMP file (.bmp)|*.bmp|GIF file (.gif)|*.gif|All Files (*.*)|*.*"
                    .Multiselect = True
                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        ' Example: picking three files raises InitWork(1, 1, 3), then raises
                        ' DoWork three times, once before each photo row is built.
                        RaiseEvent InitWork(1, 1, _OpenFileDialog.FileNames.Length)
                        For Each _ItemFile As String In _OpenFileDialog.FileNames
                            RaiseEvent DoWork()
                            Dim _APCSheetReviewHeaderPhotos As New APCSheetReviewHeaderPhotos(_XPObjectSpace.Session)
                            With _APCSheetReviewHeaderPhotos
                                .APCSheetReviewHeader = _MasterObject
                                ' Each file gets its own FileData in the same session, so each
                                ' photo row and its file are committed together by the single
                                ' CommitChanges below.
                                .PhotoFile = LoadOtherFile(_ItemFile, New FileData(_XPObjectSpace.Session))
                            End With
                        Next
                    End If
                    ' The commit runs even when the dialog is cancelled. On any exception the
                    ' message is shown with a localized caption, and the Finally block still
                    ' raises FinalWork.
                    _XPObjectSpace.CommitChanges()
                End With
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, _
                    String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
            Finally
                RaiseEvent FinalWork()
            End Try
        End If
    End Sub

    Private Sub aAPCSheetReviewHeaderPhotos_OpenPhoto_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aAPCSheetReviewHeaderPhotos_OpenPhoto.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _APCSheetReviewHeaderPhotos As APCSheetReviewHeaderPhotos = TryCast(Me.View.SelectedObjects(0), APCSheetReviewHeaderPhotos)
        If _APCSheetReviewHeaderPhotos IsNot Nothing Then
            ' Only the file-name part of the stored name is kept and joined to the temp folder.
            ' The directory check then throws for any name that resolves outside that folder.
            Dim tempFolder As String = Path.GetFullPath(Path.GetTempPath())
            Dim fileName As String = Path.GetFullPath(Path.Combine(tempFolder, Path.GetFileName(_APCSheetReviewHeaderPhotos.PhotoFile.FileName)))
            If Not String.Equals(Path.GetDirectoryName(fileName).TrimEnd(Path.DirectorySeparatorChar), _
                                 tempFolder.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("Invalid file name.")
            End If
            ' FileMode.Create overwrites an earlier copy with the same name. The stream is closed
            ' before Process.Start, so the opening program can read the finished file.
            Dim _PhotoStream As Stream = New FileStream(fileName, FileMode.Create)
            Try
                _APCSheetReviewHeaderPhotos.PhotoFile.SaveToStream(_PhotoStream)
            Finally
                _PhotoStream.Close()
            End Try
            System.Diagnostics.Process.Start(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Reads the file at the given path into the supplied FileData, sets FileName to the bare name
    ''' without its directory, and returns that same FileData. Both streams are closed even if
    ''' loading throws.
    ''' </summary>
    Private Function LoadOtherFile(ByVal _ActFile As String, ByVal _FileData As FileData) As FileData
        Dim _FileStream As New FileStream(_ActFile, FileMode.Open, FileAccess.Read)
        Dim _StreamReader As New StreamReader(_FileStream)
        Try
            _FileStream.Seek(0, SeekOrigin.Begin)
            _FileData.LoadFromStream(_ActFile, _FileStream)
            _FileData.FileName = Path.GetFileName(_ActFile)
        Finally
            _StreamReader.Close()
            _FileStream.Close()
        End Try
        Return _FileData
    End Function

End Class
