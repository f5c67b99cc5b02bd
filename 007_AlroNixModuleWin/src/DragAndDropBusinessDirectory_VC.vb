Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.TreeListEditors.Win
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.ExpressApp.Win.Controls
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices

''' <summary>
''' Controller for the BusinessDirectory list tree. It moves dragged nodes into a folder, stores
''' dropped files and Outlook mails, meetings or attachments as new records, and writes selected
''' contents out when a drag leaves the tree.
''' </summary>
Public Class DragAndDropBusinessDirectory_VC
	Inherits ViewController

	''' <summary>
	''' Required designer variable.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	Private _TreeListEditor As TreeListEditor
	Private _TreeList As TreeList

	Private _Selection As New ArrayList
	Private _EnabledSelection As Object = True

	Private _CanEmailDrop As Boolean = True

	Private _WaitFormClass As New WaitFormClass

#Region "Constructor"
	''' <summary>
	''' Required only when using Visual Studio's Designer.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New(ByVal Container As System.ComponentModel.IContainer)
		Me.New()
		Container.Add(Me)
	End Sub
#End Region

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
	End Sub

#Region "Constructor"

	Public Sub New()
		InitializeComponent()
		RegisterActions(components)
	End Sub
#End Region

	Protected Overrides Sub OnActivated()
		MyBase.OnActivated()

		' Like matches any view id that contains this text, while OnDeactivated tests only the
		' exact id.
		If View.Id Like "*BusinessDirectory_ListView*" Then
			' The tree list control exists only after ControlsCreated, so the drag handlers
			' are attached there.
			AddHandler View.ControlsCreated, AddressOf View_ControlsCreated
			If View.IsControlCreated Then
				View_ControlsCreated(View, EventArgs.Empty)
			End If

		End If

	End Sub

	Protected Overrides Sub OnDeactivated()
		MyBase.OnDeactivated()
		RemoveHandler View.ControlsCreated, AddressOf View_ControlsCreated
		RemoveHandler View.SelectionChanged, AddressOf BusinessDirectory_ListView_SelectionChanged
		If _TreeList IsNot Nothing Then
			RemoveHandler _TreeList.DragOver, AddressOf _TreeList_DragOver
			RemoveHandler _TreeList.DragDrop, AddressOf _TreeList_DragDrop
			RemoveHandler _TreeList.DragLeave, AddressOf _TreeList_DragLeave
		End If
		If View.Id = "BusinessDirectory_ListView" Then
			' The Delete action is made active again when leaving the exact list view.
			Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Active.SetItemValue("", True)
		End If

	End Sub


	Private Sub View_ControlsCreated(ByVal sender As Object, ByVal e As EventArgs)
		_TreeListEditor = CType(CType(View, DevExpress.ExpressApp.ListView).Editor, TreeListEditor)

		_TreeList = _TreeListEditor.TreeList


		' Several nodes can be dragged at once, and the move branch reparents every item in
		' _Selection.
		_TreeList.OptionsDragAndDrop.DragNodesMode = DragNodesMode.Multiple
		_TreeList.OptionsDragAndDrop.ExpandNodeOnDrag = True


		AddHandler _TreeList.DragOver, AddressOf _TreeList_DragOver
		AddHandler _TreeList.DragDrop, AddressOf _TreeList_DragDrop

		AddHandler _TreeList.DragLeave, AddressOf _TreeList_DragLeave

		AddHandler View.SelectionChanged, AddressOf BusinessDirectory_ListView_SelectionChanged

	End Sub

	Private Sub _TreeList_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
		' Accepting every effect lets files, Outlook data and tree nodes all reach DragDrop,
		' which decides the kind of drop.
		e.Effect = DragDropEffects.All
	End Sub


	''' <summary>
	''' When a drag leaves the tree, each selected record that has content is written to the
	''' temp folder under its stored file name, replacing any file with that name. The paths are
	''' then offered as a file drop list. No drag starts if no selected record has content.
	''' </summary>
	Private Sub _TreeList_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
		Dim _FileCollection As New StringCollection()
		Dim _ActFile As String
		Dim _FileStream As FileStream
		For Each f As BusinessDirectory In View.SelectedObjects
			If Not (f.FileData Is Nothing) Then
				' hozzáadjuk a fájlnévhez az elérési utat.
				_ActFile = Path.Combine(Path.GetTempPath(), Path.GetTempPath(), f.FileData.FileName)
				' Megnyitjuk a fájlt
				_FileStream = New FileStream(_ActFile, System.IO.FileMode.Create)
				' Olvasás kezdete a memóriastreamből, ahol a dokumentum bináris tartalma el van tárolva.
				f.FileData.SaveToStream(_FileStream)
				' The stream is closed before the path is offered, so the receiving program
				' gets a complete file that is no longer held open.
				_FileStream.Close()
				' Hozzáadjuk a fájlt a fájlgyüjteményhez.
				_FileCollection.Add(_ActFile)
			End If
		Next

		If _FileCollection.Count > 0 Then
			' Létrehozunk egy DataObjectet az adathordozóhoz.
			Dim data As New DataObject()
			' Hozzáadjuk a fájlgyüjteményt a dataobjecthez.
			data.SetFileDropList(_FileCollection)
			' Megkezdjük a drag&drop.
			_TreeList.DoDragDrop(data, DragDropEffects.Copy)
		End If

	End Sub

	''' <summary>
	''' Data formats are checked in order: first a file drop list, then an Outlook
	''' FileGroupDescriptor. Only when neither is present is the drop treated as a move of tree
	''' nodes.
	''' </summary>
	Private Sub _TreeList_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
		Dim FinalNode As TreeListNode = Nothing
		Dim p As Point
		Dim _FinalNodeAdded As Boolean = False
		Dim _FileDropAdded As Boolean = False
		Dim _OutlookMailAdded As Boolean = False
		Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
		Dim tl As TreeList = TryCast(sender, TreeList)
		If tl IsNot Nothing Then
			p = tl.PointToClient(New Point(e.X, e.Y))
			FinalNode = tl.CalcHitInfo(p).Node
			' Fájlt ragadtunk meg.
			If e.Data.GetDataPresent(DataFormats.FileDrop) Then
				_FileDropAdded = True
			ElseIf e.Data.GetDataPresent("FileGroupDescriptor") Then
				_OutlookMailAdded = True
			Else
				If FinalNode IsNot Nothing AndAlso TypeOf CType(FinalNode, ObjectTreeListNode).[Object] Is BusinessDirectory Then
					_FinalNodeAdded = True
				End If
			End If
		End If
		' A drop on empty space has no node to attach to, so nothing is stored or moved.
		If FinalNode Is Nothing Then
			Return
		End If

		' Only the first selected item is compared with the target node, and the target must
		' be a folder.
		If _FinalNodeAdded Then
			Dim _Object As BusinessDirectory = TryCast(CType(FinalNode, ObjectTreeListNode).[Object], BusinessDirectory)
			' A DropNode és a húzott elem ID-ja nem egyezhet.
			If (TryCast(_Selection(0), BusinessDirectory)).Oid <> _Object.Oid Then
				' ha file, akkor nem lehet fa.
				If _Object.IsFolder = True Then
					If Not (_Object Is Nothing) Then

						' Selection tracking is turned off so that a SelectionChanged raised
						' while parents change or during the commit cannot rebuild _Selection
						' while the loop iterates over it.
						_EnabledSelection = False
						For Each iSelectedObject As BusinessDirectory In _Selection
							If iSelectedObject.Oid <> _Object.Oid Then
								iSelectedObject.BusinessDirectory_Parent = _Object
							End If
						Next

						' A single commit saves all the moved items.
						os.CommitChanges()

						_EnabledSelection = True
					End If
				Else
					MsgBox("Fájl nem használható könyvtárként!", MsgBoxStyle.Information, "Figyelem!")
				End If
			Else
				MsgBox("Nem helyezhető át az elem saját magába!", MsgBoxStyle.Information, "Figyelem!")

			End If
		End If

		'CODE FOR FILE 
		If _FileDropAdded Then

			Dim o = e.Data.GetData(DataFormats.FileDrop)
			If Not (o Is Nothing) Then
				' Töröljük a selection-t.
				_Selection.Clear()
				_Selection.AddRange(View.SelectedObjects)
				Try
					' DoWork runs once per dropped path, including folders that File.Exists
					' skips.
					_WaitFormClass.Initwork(0, 1, TryCast(o, String()).Length)
					For Each _File As String In o
						_WaitFormClass.DoWork()
						' Only existing files are stored. Dropped folders fail File.Exists and
						' are skipped.
						If File.Exists(_File) Then
							' ShortName is the name without its extension, e.g.
							' "C:\a\report.pdf" gives "report".
							Dim _BD As New BusinessDirectory(os.Session)
							With _BD
								' Nem könyvtár.
								.IsFolder = False
								' Rövidleírás.
								.ShortName = Path.GetFileName(Path.GetFileNameWithoutExtension(_File))
								' Tartalom.
								.FileData = LoadOtherFile(_File, New FileData(os.Session))
								' Aktuális nod elszülünk a dropnt-a.
								.BusinessDirectory_Parent = TryCast(CType(FinalNode, ObjectTreeListNode).[Object], BusinessDirectory)
								.FileCreated = GetFileCreatedDate(_File)
								.FileModified = GetFileModifiedDate(_File)
							End With
						End If
					Next
					' One commit covers all dropped files, and an exception inside the loop
					' skips it.
					os.CommitChanges()
				Catch ex As Exception
					MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
				Finally
					_WaitFormClass.FinalWork()
				End Try
			End If
		End If

		'CODE FOR OUTLOOK E-MAIL DRAG/DROP
		If _OutlookMailAdded Then
			' The stored items come from the active explorer's current selection, not from the
			' dropped data. The dropped descriptor only decides between whole items and an
			' attachment.
			Dim _outlookApp As New Outlook.Application
			Dim _outlookActiveExplorer As Outlook.Explorer = _outlookApp.ActiveExplorer
			Dim _Object As BusinessDirectory = TryCast(CType(FinalNode, ObjectTreeListNode).[Object], BusinessDirectory)

			' ha file, akkor nem lehet fa.
			If _Object.IsFolder = True Then
				' _CanEmailDrop blocks a second Outlook drop while one is being processed. It
				' is set back to True after either branch.
				If _CanEmailDrop Then
					' ha van kijelölt elem,akkor mehet ez a cucc tovább, ha nincs akkor viszont nem.
					If _outlookActiveExplorer.Selection.Count > 0 Then
						' ha van kiválasztott elem, akkor feltiltjuk az újbóli drop-ját, amig a művelet nem végződik le!
						_CanEmailDrop = False
						' Olvassuk ki a csatolt outlookos e-mailek fájlnevét, kiterjesztésével együtt. Meg kell nézni, hogy a drag/dropra kerülő dokumentumok milyen formátumúak.
						Dim ms As MemoryStream = TryCast(e.Data.GetData("FileGroupDescriptor"), MemoryStream)
						' Kiolvassuk a stream-t egy ideiglenes fájlba, ami egy notepad dokumentumba fog menni. Ezt meg kell nézni, hogy milyen formátumú a drag-drop: ha a .msg kiterjesztés 
						' szerepel a dokumentumban, akkor a fájlnév, vagy egyezik az Outlook fájlnevével ( attachment csatolmány) vagy pedig a dokumentum kiterjesztése a csatolmánya .msg kiterjesztéssel.
						Dim _ActOlookMessage As String = Path.GetTempPath() + Path.GetRandomFileName()
						' The descriptor is written to a randomly named temp file and read
						' back line by line as text, only to test its content.
						Dim d As FileStream = File.OpenWrite(_ActOlookMessage)
						ms.WriteTo(d)
						d.Flush()
						' Bezárjuk az áramlatot.
						d.Close()
						' Megnyitjuk az ideiglenes fájlt, hogy megvizsgáljuk. Ez a fájl csak egy formátum-meghatározó eszköz, definiálja a drag/drop-ra kerülő elemek formátumát, azt hogy a draggolt elem milyen outlook elem.
						' Ő tonya, azt hogy az elemek "Fájlok-e", vagy "Outlook e-mail-ek" vagy egy "beágyazott Outlook e-mail", vagy pedig valamilyen autómatikus válasz (automatikus válaszüzenet)
						Dim s As String = ""
						' If the descriptor text contains ".msg" anywhere, whole Outlook items
						' were dragged and all selected items are stored. Otherwise a single
						' attachment is assumed.
						If File.Exists(_ActOlookMessage) Then
							Dim reader As StreamReader = New StreamReader(_ActOlookMessage)
							Do While (reader.Peek() <> -1)
								s += reader.ReadLine()
							Loop
						End If
						' Kiértékeljük az idéglenes fájl sztringjét ( ami a fájlneveket jeleniti meg) és ha a fájlnevekben van .msg kiterjesztés, akkor a szkript feltételezi, hogy egy outlook
						' e-mail fájl érkezett:
						If (s.Contains(".msg")) Then
							Try
								' Outlook selections are 1-based, so the loop runs from 1 to
								' Count.
								_WaitFormClass.Initwork(0, 1, _outlookActiveExplorer.Selection.Count())
								' számolóciklus, annyiszor menjen végig ahány kiválasztott outlook elem van.
								For idx As Integer = 1 To _outlookActiveExplorer.Selection.Count()
									' exception-t küldünk, ha nem outlook e-mail az érkezett elem, mert azt a funkció nem kezeli.
									_WaitFormClass.DoWork()
									Dim oDragDropItem = _outlookActiveExplorer.Selection(idx)
									Dim odragDropEmail As Outlook.MailItem = TryCast(oDragDropItem, Outlook.MailItem)
									Dim odragDropMeeting As Outlook.MeetingItem = TryCast(oDragDropItem, Outlook.MeetingItem)

									' An item that is neither a mail nor a meeting ends the
									' whole loop, so the commit after the loop does not run.
									If (odragDropEmail Is Nothing And odragDropMeeting Is Nothing) Then
										Throw New System.Exception("*Csak e-mail, értekezlet és találkozó típusú Outlook elemet lehet beilleszteni!")
									End If

									If odragDropEmail IsNot Nothing Then
										Try
											Dim _tempFileName As String = ""
											Dim _DestinationFile As String = ""
											' Outlook mail:
											' Nézzük meg, hogy az Actual Outlook maildnek van-e tárgya ( Subject ) és adjuk hozzá egy temp_-kezdetű változóhoz.
											' Az outlook Actuel selection-jából generálunk egy .msg nevű message-t.
											If Not (odragDropEmail.Subject Is Nothing) Then
												' Removing ":" and turning "/" into "-" lets the
												' subject serve as a file name, e.g. "Re: Q1/Q2"
												' becomes "Re Q1-Q2". Subjects that FileInfo still
												' rejects are refused below.
												_DestinationFile = odragDropEmail.Subject.Replace(":", "")
												_DestinationFile = _DestinationFile.Replace("/", "-")
											Else
												_DestinationFile = "Nincs tárgy"
											End If

											If Not IsValidFileName(_DestinationFile) Then
												Throw New System.Exception("*Illegális karakterek a tárgy mezőben!")
											End If

											' The temp path is the cleaned subject plus ".msg",
											' e.g. "Re Q1-Q2.msg". Items with equal subjects
											' reuse the same path, and each file is deleted
											' after loading.
											_tempFileName = String.Format("{0}{1}.msg", Path.GetTempPath(), _DestinationFile)
											' Mentjük a drag-dropra kerülő file-okat ideiglenes könyvtárba.
											odragDropEmail.SaveAs(_tempFileName, Outlook.OlSaveAsType.olMSG)
											' If we succeed
											If File.Exists(_tempFileName) Then
												Dim _BD As New BusinessDirectory(os.Session)
												With _BD
													' Tartalom.
													.FileData = LoadOtherFile(_tempFileName, New FileData(os.Session))
													.FileData.FileName = Path.GetFileName(_tempFileName)
													' The received time is stored as the creation date,
													' while the modified date is that of the temp file
													' just written.
													.FileCreated = odragDropEmail.ReceivedTime
													.FileModified = GetFileModifiedDate(_tempFileName)
													' Rövidleírás.
													.ShortName = Path.GetFileName(_tempFileName)
													' Aktuális nod elszülünk a dropnt-a.
													.BusinessDirectory_Parent = TryCast(CType(FinalNode, ObjectTreeListNode).[Object], BusinessDirectory)
													' Nem könyvtár.
													.IsFolder = False
													.EMail_Sender = odragDropEmail.Sender.Name
													.Email_Copy = odragDropEmail.CC
												End With
												' Töröljük a fájlt.
												File.Delete(_tempFileName)
											End If
										Catch ev As Exception
											MsgBox(ev.Message, MsgBoxStyle.Critical, "Hiba!")
										End Try
									ElseIf odragDropMeeting IsNot Nothing Then
										Try
											Dim _tempFileName As String = ""
											Dim _DestinationFile As String = ""
											' Outlook értekezlet:
											If Not (odragDropMeeting.Subject Is Nothing) Then
												_DestinationFile = odragDropMeeting.Subject.Replace(":", "")
												_DestinationFile = _DestinationFile.Replace("/", "-")
												' Meeting subjects also map "|" to "_".
												_DestinationFile = _DestinationFile.Replace("|", "_")
											Else
												_DestinationFile = "Nincs tárgy"
											End If

											If Not IsValidFileName(_DestinationFile) Then
												Throw New System.Exception("*Illegális karakterek a tárgy mezőben!")
											End If

											_tempFileName = String.Format("{0}{1}.msg", Path.GetTempPath(), _DestinationFile)
											' Mentjük a drag-dropra kerülő file-okat ideiglenes könyvtárba.
											odragDropMeeting.SaveAs(_tempFileName, Outlook.OlSaveAsType.olMSG)
											' If we succeed
											If File.Exists(_tempFileName) Then
												Dim _BD As New BusinessDirectory(os.Session)
												With _BD
													' Tartalom.
													.FileData = LoadOtherFile(_tempFileName, New FileData(os.Session))
													.FileData.FileName = Path.GetFileName(_tempFileName)
													.FileCreated = odragDropMeeting.ReceivedTime
													.FileModified = GetFileModifiedDate(_tempFileName)
													' Rövidleírás.
													.ShortName = Path.GetFileName(_tempFileName)
													' Aktuális nod elszülünk a dropnt-a.
													.BusinessDirectory_Parent = TryCast(CType(FinalNode, ObjectTreeListNode).[Object], BusinessDirectory)
													' Nem könyvtár.
													.IsFolder = False
													.EMail_Sender = odragDropMeeting.SenderName
												End With
												' Töröljük a fájlt.
												File.Delete(_tempFileName)
											End If
										Catch em As Exception
											MsgBox(em.Message, MsgBoxStyle.Critical, "Hiba!")
										Finally
											_WaitFormClass.FinalWork()
										End Try
									End If
								Next
								os.CommitChanges()
							Catch ex As Exception
							Finally
								If Marshal.IsComObject(_outlookActiveExplorer) Then Marshal.ReleaseComObject(_outlookActiveExplorer)
								If Marshal.IsComObject(_outlookActiveExplorer) Then Marshal.ReleaseComObject(_outlookActiveExplorer)
								_outlookActiveExplorer = Nothing
								If Marshal.IsComObject(_outlookApp) Then Marshal.ReleaseComObject(_outlookApp)
								_outlookApp = Nothing
								_WaitFormClass.FinalWork()
							End Try
						Else
							' Outlook filedata
							' Kiértékel a kód mindig úgy, hogy egy Outlook filedata Drag/Drop elem beágyazás és csak egy elemmel működik. Ha egyszerre több Outlok elemet akarunk beküldeni akkor nem működik a Drag/Drop.
							_WaitFormClass.Initwork(0, 1, 1)
							_WaitFormClass.DoWork()
							Dim _TempFilePath As New StringBuilder("")
							_TempFilePath.Append(Path.GetTempPath())
							' The name is read from offset 76 of the descriptor bytes, in the
							' system ANSI code page, up to the first zero byte, and is then put
							' after the temp path. Only this first name is read, so only
							' attachments with this one name are matched.
							Dim _File(512) As Byte
							ms.Read(_File, 0, 512)
							Dim j As Integer = 76
							Do While (_File(j) <> 0)
								j += 1
							Loop
							_TempFilePath.Append(Encoding.Default.GetString(_File, 76, j - 76))
							' Only the first selected Outlook item is examined here, and it is
							' read as a mail.
							Dim oDragDropItem = _outlookActiveExplorer.Selection(1)
							Dim odragDropEmail As Outlook.MailItem = TryCast(oDragDropItem, Outlook.MailItem)
							' Megnézzük van-e attachment-ja ao email-nek.
							For Each olookattachment As Outlook.Attachment In odragDropEmail.Attachments
								' Megnézzük, hogy az attachment neve megegyezik-e az olook_path-bó levágott nével.
								' Mivel a systemok elég bambák, ezért multi számú fájlok / attachmentek kezelése során mindig az olookból leadarabolt fájlból értelmezi a dokumentumok számát.
								' Tehát ha eldarabolata a _TempFilePath.ToString-et akkor a program ugy tekinti, hogy csak egy fájl dísztelenkedik az Outlookos mailje backporchjén...
								' holott ez nem igaz, hiszen pl. háromfájl van...
								If olookattachment.FileName = Path.GetFileName(_TempFilePath.ToString()) Then
									olookattachment.SaveAsFile(Path.GetTempPath + olookattachment.FileName)
									' If we succeed
									If File.Exists(Path.GetTempPath + olookattachment.FileName) Then
										Dim _BD As New BusinessDirectory(os.Session)
										With _BD
											' Tartalom.
											.FileData = LoadOtherFile(Path.GetTempPath + olookattachment.FileName, New FileData(os.Session))
											.FileData.FileName = Path.GetFileName(Path.GetTempPath + olookattachment.FileName)
											.FileCreated = GetFileCreatedDate(Path.GetTempPath + olookattachment.FileName)
											.FileModified = GetFileModifiedDate(Path.GetTempPath + olookattachment.FileName)
											' Rövidleírás.
											.ShortName = Path.GetFileName(Path.GetTempPath + olookattachment.FileName)
											' Aktuális nod elszülünk a dropnt-a.
											.BusinessDirectory_Parent = TryCast(CType(FinalNode, ObjectTreeListNode).[Object], BusinessDirectory)
											' Nem könyvtár.
											.IsFolder = False
											.EMail_Sender = odragDropEmail.Sender.Name
											.Email_Copy = odragDropEmail.CC
										End With
										' Töröljük a fájlt.
										File.Delete(Path.GetTempPath + olookattachment.FileName)
									End If
								End If
							Next
							' This branch commits and releases Outlook outside any Try, unlike
							' the whole-item branch.
							os.CommitChanges()
							If Marshal.IsComObject(_outlookActiveExplorer) Then Marshal.ReleaseComObject(_outlookActiveExplorer)
							If Marshal.IsComObject(_outlookActiveExplorer) Then Marshal.ReleaseComObject(_outlookActiveExplorer)
							_outlookActiveExplorer = Nothing
							If Marshal.IsComObject(_outlookApp) Then Marshal.ReleaseComObject(_outlookApp)
							_outlookApp = Nothing
							_WaitFormClass.FinalWork()
						End If
					End If
				End If
				' feloldjuk az dropra kerülő outlook messages számának emelségét.
				_CanEmailDrop = True
			Else
				MsgBox("Fájl nem használható könyvtárként!", MsgBoxStyle.Information, "Figyelem!")
			End If
		End If
		' Setting the effect to None tells the drag source that nothing was moved, so the
		' source keeps its items.
		e.Effect = DragDropEffects.None

	End Sub

	Private Function GetDragDropEffect(ByVal tl As TreeList, ByVal dragNode As TreeListNode, ByVal _Point As Point) As DragDropEffects
		Dim FinalNode As TreeListNode
		Dim p As Point = tl.PointToClient(_Point)
		FinalNode = tl.CalcHitInfo(p).Node

		Return DragDropEffects.Move

	End Function


	''' <summary>
	''' DragDrop moves the items held in this snapshot, not View.SelectedObjects. Updates are
	''' paused while _EnabledSelection is False.
	''' </summary>
	Private Sub BusinessDirectory_ListView_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
		If CBool(_EnabledSelection) = True Then
			_Selection.Clear()
			_Selection.AddRange(View.SelectedObjects)
		End If
	End Sub

	''' <summary>
	''' The file is opened read-only and its whole content is loaded, with FileName set to the
	''' name plus extension. A missing or unreadable file makes FileStream throw.
	''' </summary>
	Private Function LoadOtherFile(ByVal _ActFile As String, ByVal _FileData As FileData) As FileData
		Dim _FilStream As New FileStream(_ActFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
		' Stream Reader-t használunk, mivel azzal tudjuk legjobban kezelni az inputot-
		Dim _StrRead As New StreamReader(_FilStream)
		' Állítsuk be hogy a filestream, olvasási irányban a legelső bájtra álljon.
		_FilStream.Seek(0, System.IO.SeekOrigin.Begin)
		_FileData.LoadFromStream(_ActFile, _FilStream)
		' Fájl neve.
		_FileData.FileName = Path.GetFileName(_ActFile)
		_StrRead.Close()
		_FilStream.Close()
		Return _FileData
	End Function

	Private Function GetFileCreatedDate(ByVal _ActFile As String) As DateTime
		Return System.IO.File.GetCreationTime(_ActFile)
	End Function

	Private Function GetFileModifiedDate(ByVal _ActFile As String) As DateTime
		Return System.IO.File.GetLastWriteTime(_ActFile)
	End Function

	''' <summary>
	''' Returns True when FileInfo accepts the string as a path. No file is created or checked
	''' for existence, and Nothing returns False.
	''' </summary>
	Public Function IsValidFileName(ByVal fn As String) As Boolean
		Try
			Dim fi As New System.IO.FileInfo(fn)
		Catch
			Return False
		End Try
		Return True
	End Function


End Class
