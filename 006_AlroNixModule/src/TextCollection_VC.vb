' Builds pick-lists of text values already used in stored records, then copies the picked value
' into the object in the current view, for four popup window actions. Each
' CustomizePopupWindowParams handler opens a fresh object space and gathers distinct non-empty
' strings from persisted records. It wraps each string in an in-memory TextCollection row and
' shows the rows in "TextCollection_ListView". The matching Execute handler reads what was picked
' in that popup and writes it into the first selected object of the current view. Every event
' handler reports exceptions in a message box instead of rethrowing them.
Imports AlroNix.Module.CustomizeDevExpress
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering.Helpers
Imports AlroNix.Module.CustomizeDevExpress.Actions.ActionCustomization

Partial Public Class TextCollection_VC
    Inherits ViewController
    ''' <summary>
    ''' InitializeComponent creates the components container, so it must run first. RegisterActions
    ''' then attaches the popup actions held in that container to this controller, so their events
    ''' reach the handlers below.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub


    ''' <summary>
    ''' Fills the popup for the first group field. It reads RowGroup1 from every record of the class
    ''' chosen by View.Tag and offers each distinct non-empty value once. An unknown tag leaves the
    ''' list empty, but the popup still opens.
    ''' </summary>
    Private Sub aTextCollection_CreateCollection_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aTextCollection_CreateCollection_RW1.CustomizePopupWindowParams
        Try
            ' A separate object space keeps the helper TextCollection rows out of the current
            ' view's object space. Nothing in this handler commits it.
            Dim tmpObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            ' The collection source is bound to the temporary object space, so its rows are
            ' created in that space's session.
            Dim tmpCollectionSource As New CollectionSource(tmpObjectSpace, GetType(TextCollection))
            Dim tmpGroups As New ArrayList

            ' The tag set on the view decides which persistent class is scanned. The last two tags
            ' both scan CustomersFileAttachment, so they produce the same list.
            Select Case View.Tag
                Case "aCRM_LeadsDocumentation_ChangeGroup"
                    For Each act As CRM_LeadsDocumentation In New XPCollection(Of CRM_LeadsDocumentation)(tmpObjectSpace.Session)
                        ' Together with the Else branch, this keeps values unique in first-seen
                        ' order. For RowGroup1 values "A", "", "B", "A" the list becomes "A", "B".
                        ' An empty or null value is never added, whether or not the list is empty
                        ' yet. The whole table is loaded, with no criterion.
                        If tmpGroups.Count = 0 And Not String.IsNullOrEmpty(act.RowGroup1) Then
                            tmpGroups.Add(act.RowGroup1)
                        Else
                            If Not tmpGroups.Contains(act.RowGroup1) And Not String.IsNullOrEmpty(act.RowGroup1) Then
                                tmpGroups.Add(act.RowGroup1)
                            End If
                        End If
                    Next
                    Exit Select
                Case "aCustomersFileAttachment_ChangeGroup"
                    For Each act As CustomersFileAttachment In New XPCollection(Of CustomersFileAttachment)(tmpObjectSpace.Session)
                        If tmpGroups.Count = 0 And Not String.IsNullOrEmpty(act.RowGroup1) Then
                            tmpGroups.Add(act.RowGroup1)
                        Else
                            If Not tmpGroups.Contains(act.RowGroup1) And Not String.IsNullOrEmpty(act.RowGroup1) Then
                                tmpGroups.Add(act.RowGroup1)
                            End If
                        End If
                    Next
                    Exit Select
                Case "aProductsDocumentations_ChangeGroup"
                    For Each act As ProductsDocumentations In New XPCollection(Of ProductsDocumentations)(tmpObjectSpace.Session)
                        If tmpGroups.Count = 0 And Not String.IsNullOrEmpty(act.RowGroup1) Then
                            tmpGroups.Add(act.RowGroup1)
                        Else
                            If Not tmpGroups.Contains(act.RowGroup1) And Not String.IsNullOrEmpty(act.RowGroup1) Then
                                tmpGroups.Add(act.RowGroup1)
                            End If
                        End If
                    Next
                    Exit Select
                Case "aCustomersDocFileAttachment_ChangeGroup"
                    For Each act As CustomersFileAttachment In New XPCollection(Of CustomersFileAttachment)(tmpObjectSpace.Session)
                        If tmpGroups.Count = 0 And Not String.IsNullOrEmpty(act.RowGroup1) Then
                            tmpGroups.Add(act.RowGroup1)
                        Else
                            If Not tmpGroups.Contains(act.RowGroup1) And Not String.IsNullOrEmpty(act.RowGroup1) Then
                                tmpGroups.Add(act.RowGroup1)
                            End If
                        End If
                    Next
                    Exit Select
                ' Setting the list to Nothing skips the row-building loop below, so the popup
                ' opens with no rows.
                Case Else
                    tmpGroups = Nothing
            End Select

            If tmpGroups IsNot Nothing Then
                For Each item As String In tmpGroups
                    ' Each distinct value becomes one TextCollection row in the temporary session.
                    ' The row's RowGroup carries the text that is shown and later read back by
                    ' Execute.
                    Dim groupRow As New TextCollection(tmpObjectSpace.Session)
                    groupRow.RowGroup = item
                    tmpCollectionSource.Add(groupRow)
                Next
            End If
            ' The third argument makes this a root list view. Assigning it to e.View is what gives
            ' the popup window its content.
            e.View = Application.CreateListView("TextCollection_ListView", tmpCollectionSource, True)
        Catch ex As Exception
            ' Any failure is shown with a localized caption. Because the assignment to e.View is
            ' the last step of the Try block, a failure leaves e.View as it was.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the user confirms the RowGroup1 popup. Only the first selected row of the popup
    ''' and the first selected object of the current view are used. ChangeRowGroup1 is set together
    ''' with the new value.
    ''' </summary>
    Private Sub aTextCollection_CreateCollection_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aTextCollection_CreateCollection_RW1.Execute
        Try
            ' If the current selection is not a ChangeFileAttachment_PopUp, TryCast yields Nothing
            ' and the next assignment throws, which ends in the message box. An empty popup
            ' selection likewise throws at SelectedObjects(0).
            Dim attachmentPopup As ChangeFileAttachment_PopUp = TryCast(View.SelectedObjects(0), ChangeFileAttachment_PopUp)
            attachmentPopup.RowGroup1 = TryCast(e.PopupWindow.View.SelectedObjects(0), TextCollection).RowGroup
            attachmentPopup.ChangeRowGroup1 = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same scan as the RowGroup1 popup, but over RowGroup2, keeping values unique,
    ''' non-empty and in first-seen order.
    ''' </summary>
    Private Sub aTextCollection_CreateCollection_RW2_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aTextCollection_CreateCollection_RW2.CustomizePopupWindowParams
        Try
            Dim tmpObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tmpCollectionSource As New CollectionSource(tmpObjectSpace, GetType(TextCollection))
            Dim tmpGroups As New ArrayList

            ' This tag-to-class mapping repeats the one in the RowGroup1 handler, so a tag added
            ' or renamed there needs the same change here.
            Select Case View.Tag
                Case "aCRM_LeadsDocumentation_ChangeGroup"
                    For Each act As CRM_LeadsDocumentation In New XPCollection(Of CRM_LeadsDocumentation)(tmpObjectSpace.Session)
                        If tmpGroups.Count = 0 And Not String.IsNullOrEmpty(act.RowGroup2) Then
                            tmpGroups.Add(act.RowGroup2)
                        Else
                            If Not tmpGroups.Contains(act.RowGroup2) And Not String.IsNullOrEmpty(act.RowGroup2) Then
                                tmpGroups.Add(act.RowGroup2)
                            End If
                        End If
                    Next
                    Exit Select
                Case "aCustomersFileAttachment_ChangeGroup"
                    For Each act As CustomersFileAttachment In New XPCollection(Of CustomersFileAttachment)(tmpObjectSpace.Session)
                        If tmpGroups.Count = 0 And Not String.IsNullOrEmpty(act.RowGroup2) Then
                            tmpGroups.Add(act.RowGroup2)
                        Else
                            If Not tmpGroups.Contains(act.RowGroup2) And Not String.IsNullOrEmpty(act.RowGroup2) Then
                                tmpGroups.Add(act.RowGroup2)
                            End If
                        End If
                    Next
                    Exit Select
                Case "aProductsDocumentations_ChangeGroup"
                    For Each act As ProductsDocumentations In New XPCollection(Of ProductsDocumentations)(tmpObjectSpace.Session)
                        If tmpGroups.Count = 0 And Not String.IsNullOrEmpty(act.RowGroup2) Then
                            tmpGroups.Add(act.RowGroup2)
                        Else
                            If Not tmpGroups.Contains(act.RowGroup2) And Not String.IsNullOrEmpty(act.RowGroup2) Then
                                tmpGroups.Add(act.RowGroup2)
                            End If
                        End If
                    Next
                    Exit Select
                Case "aCustomersDocFileAttachment_ChangeGroup"
                    For Each act As CustomersFileAttachment In New XPCollection(Of CustomersFileAttachment)(tmpObjectSpace.Session)
                        If tmpGroups.Count = 0 And Not String.IsNullOrEmpty(act.RowGroup2) Then
                            tmpGroups.Add(act.RowGroup2)
                        Else
                            If Not tmpGroups.Contains(act.RowGroup2) And Not String.IsNullOrEmpty(act.RowGroup2) Then
                                tmpGroups.Add(act.RowGroup2)
                            End If
                        End If
                    Next
                    Exit Select
                Case Else
                    tmpGroups = Nothing
            End Select

            If tmpGroups IsNot Nothing Then
                For Each item As String In tmpGroups
                    Dim groupRow As New TextCollection(tmpObjectSpace.Session)
                    groupRow.RowGroup = item
                    tmpCollectionSource.Add(groupRow)
                Next
            End If
            e.View = Application.CreateListView("TextCollection_ListView", tmpCollectionSource, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of the RowGroup1 Execute handler: it copies the first picked row's RowGroup into
    ''' RowGroup2 and sets ChangeRowGroup2.
    ''' </summary>
    Private Sub aTextCollection_CreateCollection_RW2_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aTextCollection_CreateCollection_RW2.Execute
        Try
            Dim attachmentPopup As ChangeFileAttachment_PopUp = TryCast(View.SelectedObjects(0), ChangeFileAttachment_PopUp)
            attachmentPopup.RowGroup2 = TryCast(e.PopupWindow.View.SelectedObjects(0), TextCollection).RowGroup
            attachmentPopup.ChangeRowGroup2 = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub


    ''' <summary>
    ''' Offers the Description texts already used on invoices of the same customer as the
    ''' ORI_Invoice_Popup selected in the current view.
    ''' </summary>
    Private Sub aInvoiceHeader_Description_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aInvoiceHeader_Description.CustomizePopupWindowParams
        Try
            Dim tmpObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tmpPopUp As ORI_Invoice_Popup = TryCast(Me.View.SelectedObjects(0), ORI_Invoice_Popup)
            ' Without the popup object there is no customer to filter by, so the handler stops
            ' with a fixed message, which the Catch block shows.
            If tmpPopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim tmpCollectionSource As New CollectionSource(tmpObjectSpace, GetType(TextCollection))
            Dim tmpGroups As New ArrayList
            ' GetObject loads the popup's CustomersFrom into the temporary object space, so the
            ' parameterised criterion compares it with an object of the same session. Only
            ' InvoiceHeader records whose CustomersFrom equals that object are read.
            For Each act As InvoiceHeader In New XPCollection(Of InvoiceHeader)(tmpObjectSpace.Session, CriteriaOperator.Parse("CustomersFrom=?", tmpObjectSpace.GetObject(Of CustomersFrom)(tmpPopUp.CustomersFrom)))
                ' Empty descriptions are skipped first, then duplicates. Descriptions "Net 30",
                ' "", "Net 30", "Cash" yield "Net 30", "Cash".
                If Not String.IsNullOrEmpty(act.Description) Then
                    If tmpGroups.Count = 0 Then
                        tmpGroups.Add(act.Description)
                    Else
                        If Not tmpGroups.Contains(act.Description) Then
                            tmpGroups.Add(act.Description)
                        End If
                    End If
                End If
            Next
            ' There is no Nothing case here, so a customer without descriptions still gets a
            ' popup, just an empty one.
            For Each item As String In tmpGroups
                Dim groupRow As New TextCollection(tmpObjectSpace.Session)
                groupRow.RowGroup = item
                tmpCollectionSource.Add(groupRow)
            Next
            e.View = Application.CreateListView("TextCollection_ListView", tmpCollectionSource, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Appends every text picked in the popup to the Description of the selected ORI_Invoice_Popup,
    ''' so several rows can be added in one go.
    ''' </summary>
    Private Sub aInvoiceHeader_Description_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aInvoiceHeader_Description.Execute
        Try
            Dim tmpSelected As ORI_Invoice_Popup = TryCast(Me.View.SelectedObjects(0), ORI_Invoice_Popup)
            ' An empty pick raises an exception whose message ends up in the message box, and
            ' Description stays unchanged.
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            For Each item As TextCollection In e.PopupWindow.View.SelectedObjects
                ' The first text replaces an empty Description, and each later one goes on a new
                ' line after a CR LF pair. With an empty Description and picks "X", "Y", the
                ' result is "X" & vbCrLf & "Y". With an existing "Old" it is "Old", "X", "Y" on
                ' three lines, in the order SelectedObjects returns them.
                If String.IsNullOrEmpty(tmpSelected.Description) Then tmpSelected.Description = item.RowGroup Else tmpSelected.Description += Chr(13) & Chr(10) & item.RowGroup
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub


    ''' <summary>
    ''' Follows the invoice Description popup's pattern, collecting distinct non-empty Note values
    ''' of DeliveryNoteOutHeader records for the customer of the selected
    ''' DeliveryNoteOutfromStorageOutrowsInRowsPopup.
    ''' </summary>
    Private Sub aDeliveryNoteOutHeader_Note_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aDeliveryNoteOutHeader_Note.CustomizePopupWindowParams
        Try
            Dim tmpObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tmpPopUp As DeliveryNoteOutfromStorageOutrowsInRowsPopup = TryCast(Me.View.SelectedObjects(0), DeliveryNoteOutfromStorageOutrowsInRowsPopup)
            If tmpPopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim tmpCollectionSource As New CollectionSource(tmpObjectSpace, GetType(TextCollection))
            Dim tmpGroups As New ArrayList
            ' As in the invoice case, the customer is brought into this object space before the
            ' criterion is applied.
            For Each act As DeliveryNoteOutHeader In New XPCollection(Of DeliveryNoteOutHeader)(tmpObjectSpace.Session, CriteriaOperator.Parse("CustomersFrom=?", tmpObjectSpace.GetObject(Of CustomersFrom)(tmpPopUp.CustomersFrom)))
                If Not String.IsNullOrEmpty(act.Note) Then
                    If tmpGroups.Count = 0 Then
                        tmpGroups.Add(act.Note)
                    Else
                        If Not tmpGroups.Contains(act.Note) Then
                            tmpGroups.Add(act.Note)
                        End If
                    End If
                End If
            Next
            For Each item As String In tmpGroups
                Dim groupRow As New TextCollection(tmpObjectSpace.Session)
                groupRow.RowGroup = item
                tmpCollectionSource.Add(groupRow)
            Next
            e.View = Application.CreateListView("TextCollection_ListView", tmpCollectionSource, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Appends the picked texts to the popup's Note, joined with CR LF in the same way as the
    ''' invoice Description handler.
    ''' </summary>
    Private Sub aDeliveryNoteOutHeader_Note_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aDeliveryNoteOutHeader_Note.Execute
        Try
            Dim tmpSelected As DeliveryNoteOutfromStorageOutrowsInRowsPopup = TryCast(Me.View.SelectedObjects(0), DeliveryNoteOutfromStorageOutrowsInRowsPopup)
            ' With no row picked, the exception's message ends up in the message box and Note is
            ' left untouched.
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            For Each item As TextCollection In e.PopupWindow.View.SelectedObjects
                ' For an existing Note "A" and picks "B", "C", the result is three lines: A, B, C.
                If String.IsNullOrEmpty(tmpSelected.Note) Then tmpSelected.Note = item.RowGroup Else tmpSelected.Note += Chr(13) & Chr(10) & item.RowGroup
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class
