' Drives the bank-transfer screens of an XAF application. It tracks the rows a user selects in
' RegistryBankTransfer list views and writes them out as fixed-width PAYORD files for HUF and
' foreign-currency transfers. It also lets users split, merge, re-tag and inspect transfer
' packages. OnActivated switches actions and framework controllers on or off by view id and wires
' the selection and dialog-accept handlers, which OnDeactivated unhooks. The export popups freeze
' _selection through _noselect while a BankParameterDEV record is prepared, and the Execute
' handlers consume and clear it; most actions finish by running the refresh action so the list
' reloads.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Linq
Imports System.Text
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Base.General

Public Class BankVC
    Inherits DevExpress.ExpressApp.ViewController
    ''' <summary>
    ''' Snapshot of the RegistryBankTransferView rows selected in a RegistryBankTransfer list view.
    ''' The export, merge and no-transfer actions read this list instead of View.SelectedObjects,
    ''' and it is cleared after each export or no-transfer run.
    ''' </summary>
    Protected _selection As ArrayList
    Protected _selection_group As ArrayList
    ''' <summary>
    ''' While True, view_SelectionChanged leaves _selection untouched, so selection events raised
    ''' while an export popup is open cannot replace the rows being exported. Both Cancel handlers
    ''' and both Execute handlers set it back to False.
    ''' </summary>
    Protected _noselect As Boolean = False


    ''' <summary>
    ''' Both lists are created before the designer components are set up, so the selection handlers
    ''' find non-null lists from the start.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _selection = New ArrayList
        _selection_group = New ArrayList

        InitializeComponent()
        ' Register your Controller's Actions.
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Starts from a state where the attachments, registry, PDCI and divide actions are switched
    ''' off. It switches them back on only for the view ids matched below, so other views hosting
    ''' this controller do not offer them.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        Me.Frame.GetController(Of BankVC)().aViewAttachments_Bank.Active.SetItemValue("", False)
        Me.Frame.GetController(Of BankVC)().aViewRegistry.Active.SetItemValue("", False)
        Me.Frame.GetController(Of BankVC)().aViewPDCI_Bank.Active.SetItemValue("", False)
        Me.Frame.GetController(Of BankVC)().aBankDivide.Active.SetItemValue("", False)

        ' Like with a trailing * matches every view id that starts with
        ' RegistryBankTransfer_ListView, including the _Not_Transfered variant handled further
        ' down. In these lists delete, new, link/unlink and open-current-object are switched off.
        If Me.View.Id Like "RegistryBankTransfer_ListView*" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).DeleteAction.Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).NewObjectAction.Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of BankVC)().aViewAttachments_Bank.Active.SetItemValue("", True)
            Me.Frame.GetController(Of BankVC)().aViewRegistry.Active.SetItemValue("", True)
            Me.Frame.GetController(Of BankVC)().aViewPDCI_Bank.Active.SetItemValue("", True)
            ' Selection tracking is attached only for these list views; OnDeactivated removes the
            ' same handler under the same test.
            AddHandler View.SelectionChanged, AddressOf view_SelectionChanged
        End If
        ' Each of these dialog detail views hooks the dialog's Accept so the Save-context
        ' validation in AcceptAction_Executing runs before the popup is accepted.
        If Me.View.Id = "GLBankDivide_DetailView" Then
            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf Me.AcceptAction_Executing
        End If
        If Me.View.Id = "BankParameterDEV_DetailView" Then
            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf Me.AcceptAction_Executing
        End If
        ' Divide and merge are switched on only for the not-transferred list.
        If Me.View.Id = "RegistryBankTransfer_ListView_Not_Transfered" Then
            Me.Frame.GetController(Of BankVC)().aBankDivide.Active.SetItemValue("", True)
            Me.Frame.GetController(Of BankVC)().aBankMerge.Active.SetItemValue("", True)
        End If
        If Me.View.Id = "BankNoTransferPopup" Then
            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf Me.AcceptAction_Executing
        End If

    End Sub
    ''' <summary>
    ''' Undoes the activation changes. The delete controller is restored for every matching list
    ''' view, while the delete, new and link actions and the divide action are reset only when the
    ''' view id is exactly RegistryBankTransfer_ListView.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()

        MyBase.OnDeactivated()
        If Me.View.Id Like "RegistryBankTransfer_ListView*" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", True)
            RemoveHandler View.SelectionChanged, AddressOf view_SelectionChanged
        End If
        If Me.View.Id = "GLBankDivide_DetailView" Then
            RemoveHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf Me.AcceptAction_Executing
        End If
        If Me.View.Id = "BankParameterDEV_DetailView" Then
            RemoveHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf Me.AcceptAction_Executing
        End If

        If Me.View.Id = "RegistryBankTransfer_ListView" Then
            Me.Frame.GetController(Of BankVC)().aBankDivide.Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).DeleteAction.Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).NewObjectAction.Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", True)
        End If

    End Sub
    ''' <summary>
    ''' Writes one fixed-width PAYORD line per non-blocked row in _selection into a file under the
    ''' popup's FolderName. It stamps each written row with the file name, then resets the parameter
    ''' record and commits both object spaces. Rows are loaded from the view's object space by the
    ''' Oid of their RegistryBankTransferView, so the edits land on the persistent
    ''' RegistryBankTransfer objects.
    ''' </summary>
    Private Sub DownloadToMKBHUF(ByVal _View As DevExpress.ExpressApp.View, ByVal e As PopupWindowShowActionExecuteEventArgs)
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' The popup shows the single BankParameterDEV built in
        ' aSaveElectraHUF_CustomizePopupWindowParams, so the first selected object is taken. Its
        ' bank account is the ordering account written into every line.
        Dim o_dev As BankParameterDEV = TryCast(e.PopupWindow.View.SelectedObjects(0), BankParameterDEV)
        Dim AccountNumber As String = o_dev.BankInformation.AccountNumber

        Dim o As RegistryBankTransfer
        ' An empty selection ends the export before any file is created.
        If _selection Is Nothing Or _selection.Count <= 0 Then
            Exit Sub
        End If


        Dim DocNumber, Note As String
        Dim cnt As Long
        Dim sInput As String
        Dim AccNumber As String
        Dim sDate As String
        ' Builds a yyyymmdd string from the execution date with zero padding; month 3 and day 5,
        ' for example, become "03" and "05" after the four-digit year. The same string goes into
        ' the file name and the date field of each line.
        sDate = Format(Year(o_dev.DateExecution), "0000")
        sDate = sDate & Format(Month(o_dev.DateExecution), "00")
        sDate = sDate & Format(Microsoft.VisualBasic.Day(o_dev.DateExecution), "00")

        ' The first selected row supplies the own-company name used in the generated file name.
        o = os.GetObjectByKey(Of RegistryBankTransfer)(TryCast(_selection(0), RegistryBankTransferView).Oid)

        Dim NameFrom, NameTo, FileName, strAccountNumberCustomersFrom, str_Bruttoamount_HUF As String
        ' Without a custom name, the file name takes the first 10 characters of the own company's
        ' full name, with dots and spaces turned into underscores. Then come "_", the date, and
        ' the current hour and minute without the colon. For example, "Abc Def. Ghi" gives
        ' "Abc_Def__G", followed by the date, the time and .HUF.
        If o_dev.CustomFileName = "" Then
            FileName = Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Mid(o.RegistryHeader.CustomersFrom.FullName, 1, 10), ".", "_"), " ", "_") & "_" & sDate & Microsoft.VisualBasic.Replace(Format(Now, "HH:mm"), ":", "") & ".HUF"
        Else
            FileName = o_dev.CustomFileName
        End If

        ' FileMode.Create replaces any existing file of that name. Encoding.ASCII turns characters
        ' outside ASCII into question marks, which is why the name and text fields pass through
        ' ANSITo852 first.
        Dim aFile As New System.IO.FileStream(o_dev.FolderName & "/" & FileName, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
        Dim _writer As New System.IO.StreamWriter(aFile, System.Text.Encoding.ASCII)
        For cnt = 0 To _selection.Count - 1
            o = os.GetObjectByKey(Of RegistryBankTransfer)(TryCast(_selection(cnt), RegistryBankTransferView).Oid)
            ' Blocked rows are skipped: they get no line and keep their BankSavedFileName.
            If o.IsBlocked = False Then
                strAccountNumberCustomersFrom = o.RegistryHeader.CustomersFrom.Name
                ' A partner with an empty short name gets its full name copied in and flushed to
                ' the session at once, so the recipient field is filled and later rows of the same
                ' partner see the stored value.
                If o.RegistryHeader.Customers.Name = "" Then
                    o.RegistryHeader.Customers.Name = o.RegistryHeader.Customers.FullName
                    os.Session.FlushChanges()
                End If
                NameFrom = o.RegistryHeader.Customers.Name

                ' The recipient account has its dashes removed, is passed to AlignStr with "0" to
                ' width 24, then with spaces to width 47. DownloadToMKBDEV shapes its accounts
                ' with the same two steps.
                AccNumber = Replace(o.RegistryHeader.F_CustomerBankAccounts.AccountNumber, "-", "")
                AccNumber = AlignStr(AccNumber, eDirection.Right, "0", 24)
                AccNumber = AlignStr(Replace(AccNumber, "-", ""), eDirection.Right, " ", 47)

                ' The HUF amount comes from the view row, not the persistent object. It is rounded
                ' half away from zero to whole forints and ",00" is appended, e.g. 12345.5 becomes
                ' "12346,00".
                str_Bruttoamount_HUF = LTrim(RTrim(CStr(Math.Round(TryCast(_selection(cnt), RegistryBankTransferView).AmountHUF, 0, MidpointRounding.AwayFromZero)))) & ",00"


                DocNumber = o.RegistryHeader.DocumentNumber
                Note = o.Note

                NameFrom = AlignStr(Replace(NameFrom, vbNewLine, " "), eDirection.Right, " ", 32)
                ' Any dot is stripped before the amount is padded with leading zeros to 13
                ' characters.
                str_Bruttoamount_HUF = AlignStr(Replace(str_Bruttoamount_HUF, ".", ""), eDirection.Left, "0", 13)

                ' Each line is assembled field by field in a fixed order and width. Changing one
                ' width or the order shifts every following field, so the layout has to be edited
                ' as a whole.
                sInput = "PAYORD"
                sInput = sInput & "DO"
                sInput = sInput & "20000101000000"
                ' The ordering account is padded with spaces to width 47, and then every run of
                ' eight zeros in it is replaced by eight spaces.
                sInput = sInput & Replace(AlignStr(Replace(AccountNumber, "-", ""), eDirection.Right, " ", 47), "00000000", "        ")
                sInput = sInput & "0"
                sInput = sInput & ANSITo852(AlignStr(Replace(strAccountNumberCustomersFrom, vbNewLine, " "), eDirection.Right, " ", 32)) 'AZ Megrendelő neve'
                sInput = sInput & AlignStr(" ", eDirection.Left, " ", 117)
                sInput = sInput & AccNumber
                sInput = sInput & "0"
                sInput = sInput & AlignStr(" ", eDirection.Left, " ", 64)
                sInput = sInput & ANSITo852(AlignStr(Replace(NameFrom, vbNewLine, " "), eDirection.Right, " ", 32)) 'Címzet neve'
                sInput = sInput & AlignStr(" ", eDirection.Left, " ", 229)
                sInput = sInput & ANSITo852(AlignStr(DocNumber, eDirection.Right, " ", 32)) 'Hivatkozási szám'
                sInput = sInput & ANSITo852(AlignStr(Note, eDirection.Right, " ", 64))
                sInput = sInput & ANSITo852(AlignStr(" ", eDirection.Left, " ", 6))
                sInput = sInput & AlignStr(" ", eDirection.Left, " ", 90)
                sInput = sInput & "1111"
                sInput = sInput & AlignStr(" ", eDirection.Left, " ", 17)
                sInput = sInput & "HUF"
                sInput = sInput & "0"
                sInput = sInput & AlignStr(str_Bruttoamount_HUF, eDirection.Left, " ", 13)
                sInput = sInput & AlignStr(" ", eDirection.Left, " ", 12)
                sInput = sInput & AlignStr(sDate, eDirection.Left, " ", 8)
                sInput = sInput & AlignStr(" ", eDirection.Left, " ", 95)
                ' Each record ends with a new line, and the writer receives exactly one record per
                ' pass.
                sInput = sInput & "00" ' : Hívól bank költségmód : kód "SHA" esetén "20", "00" esetén "0") "01':
                sInput = sInput & vbNewLine
                _writer.Write(sInput)

                ' The row is marked with the file it was written to; the change stays pending in
                ' the object space until the commits at the end.
                o.BankSavedFileName = FileName
                o.Save()

            End If
        Next cnt


        ' Closing the writer flushes and closes the file stream before any database commit, so the
        ' written file exists even if a commit below fails.
        _writer.Close()

        ' The parameter record's totals are reset and its account unlinked, so the next export
        ' starts fresh. It is committed through the popup's object space first, then the row
        ' stamps through the view's object space.
        o_dev.TransferTotalDEV = 0
        o_dev.TransferCount = 0
        o_dev.TransferTotalHUF = 0
        o_dev.BankInformation = Nothing
        o_dev.Save()

        e.PopupWindow.View.ObjectSpace.CommitChanges()
        os.CommitChanges()

    End Sub

    ''' <summary>
    ''' Foreign-currency counterpart of DownloadToMKBHUF, with the same selection, skip and stamping
    ''' rules. Here the line is an IN order dated with the execution date and always uses a
    ''' generated .DEV file name. It also carries currency codes and the parameter's BankCost.
    ''' </summary>
    Private Sub DownloadToMKBDEV(ByVal _View As DevExpress.ExpressApp.View, ByVal e As PopupWindowShowActionExecuteEventArgs)
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o_dev As BankParameterDEV = TryCast(e.PopupWindow.View.SelectedObjects(0), BankParameterDEV)
        Dim AccountNumber As String
        Dim o As RegistryBankTransfer

        If _selection Is Nothing Or _selection.Count <= 0 Then
            Exit Sub
        End If

        Dim sDate As String
        sDate = Format(Year(o_dev.DateExecution), "0000")
        sDate = sDate & Format(Month(o_dev.DateExecution), "00")
        sDate = sDate & Format(Microsoft.VisualBasic.Day(o_dev.DateExecution), "00")

        o = os.GetObjectByKey(Of RegistryBankTransfer)(TryCast(_selection(0), RegistryBankTransferView).Oid)

        Dim NameFrom, NameTo, FileName, strAccountNumberCustomersFrom, Amount_DEV As String
        Dim DocNumber, Note As String

        ' CustomFileName is not consulted here; the name is always built from the company name,
        ' date and time.
        FileName = Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Mid(o.RegistryHeader.CustomersFrom.FullName, 1, 10), ".", "_"), " ", "_") & "_" & sDate & Microsoft.VisualBasic.Replace(Format(Now, "HH:mm"), ":", "") & ".DEV"
        NameTo = o.RegistryHeader.CustomersFrom.FullName
        ' The ordering account is computed once, outside the loop: dashes removed, then padded by
        ' AlignStr with "0" to width 24 and with spaces to width 47.
        AccountNumber = Replace(o_dev.BankInformation.AccountNumber, "-", "")

        AccountNumber = AlignStr(AccountNumber, eDirection.Right, "0", 24)
        AccountNumber = AlignStr(Replace(AccountNumber, "-", ""), eDirection.Right, " ", 47)

        Dim cnt As Long
        Dim sInput As String
        Dim aFile As New System.IO.FileStream(o_dev.FolderName & "/" & FileName, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
        Dim _writer As New System.IO.StreamWriter(aFile, System.Text.Encoding.ASCII)
        For cnt = 0 To _selection.Count - 1
            o = os.GetObjectByKey(Of RegistryBankTransfer)(TryCast(_selection(cnt), RegistryBankTransferView).Oid)
            If o.IsBlocked = False Then
                If o.RegistryHeader.Customers.Name = "" Then
                    o.RegistryHeader.Customers.Name = o.RegistryHeader.Customers.FullName
                    os.Session.FlushChanges()
                End If
                NameFrom = o.RegistryHeader.Customers.Name

                strAccountNumberCustomersFrom = Replace(o.RegistryHeader.F_CustomerBankAccounts.AccountNumber, "-", "")
                strAccountNumberCustomersFrom = AlignStr(strAccountNumberCustomersFrom, eDirection.Right, "0", 24)
                strAccountNumberCustomersFrom = AlignStr(Replace(strAccountNumberCustomersFrom, "-", ""), eDirection.Right, " ", 47)

                ' The amount is rounded half away from zero to two decimals and formatted with
                ' "0.00". Removing the comma here and the dot below drops the decimal separator
                ' whatever the culture, leaving two implied decimals; e.g. 1234.5 becomes
                ' "1234.50" or "1234,50" and then "123450".
                Amount_DEV = Replace(LTrim(RTrim(Format(Math.Round(TryCast(_selection(cnt), RegistryBankTransferView).AmountDEV, 2, MidpointRounding.AwayFromZero), "0.00"))), ",", "")

                DocNumber = o.RegistryHeader.DocumentNumber
                Note = o.Note

                NameFrom = AlignStr(Replace(NameFrom, vbNewLine, " "), eDirection.Right, " ", 32)
                Amount_DEV = AlignStr(Replace(Amount_DEV, ".", ""), eDirection.Left, "0", 13)

                sInput = "PAYORD"
                sInput = sInput & "IN"
                ' Unlike the HUF file, this time-stamp field holds the execution date followed by
                ' six zeros.
                sInput = sInput & sDate & "000000"
                sInput = sInput & AccountNumber
                sInput = sInput & "0"
                ' The own company's full name fills the 140-character ordering-party field.
                sInput = sInput & ANSITo852(AlignStr(Replace(NameTo, vbNewLine, " "), eDirection.Right, " ", 140)) 'Ezen a helyen a Megrendelő (Saját cég) neve Az Megrendelő neve'
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 9)
                sInput = sInput & strAccountNumberCustomersFrom 'AZ CÍMZETT SZÁMLA
                sInput = sInput & "0"
                sInput = sInput & AlignStr(o.RegistryHeader.F_CustomerBankAccounts.ShortName, eDirection.Right, " ", 64)
                sInput = sInput & ANSITo852(AlignStr(Replace(NameFrom, vbNewLine, " "), eDirection.Right, " ", 140)) 'Ezen a helyen a Címzet (ktg.név) neve'
                sInput = sInput & "HU"
                sInput = sInput & AlignStr(o.RegistryHeader.F_CustomerBankAccounts.SWIFT, eDirection.Left, " ", 15) 'Szállító Bank SWIFT kódja
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 35)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 1) '12
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 1)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 15)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 16)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 1)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 35)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 95)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 1)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 4)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 60)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 24)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 8)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 1)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 1)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 1)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 1)
                ' Two currency codes are written, each padded to three characters: first the
                ' parameter record's currency, then the invoice header's currency.
                sInput = sInput & AlignStr(o_dev.CurrencyName.ShortName, eDirection.Right, " ", 3)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 14)
                sInput = sInput & AlignStr(o.RegistryHeader.F_CurrencyName.ShortName, eDirection.Right, " ", 3)
                sInput = sInput & "2"
                sInput = sInput & AlignStr(Amount_DEV, eDirection.Left, "0", 13)
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 12)
                sInput = sInput & sDate
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 12)
                ' BankCost is written as stored, with no padding, so its length directly shifts
                ' the fields after it.
                sInput = sInput & o_dev.BankCost & "" ' : Hívól bank költségmód : kód "SHA" esetén "20", "00" esetén "0") "01':
                sInput = sInput & AlignStr(" ", eDirection.Right, " ", 82)
                sInput = sInput & "00" ' : Hívól bank költségmód : kód "SHA" esetén "20", "00" esetén "0") "01':
                sInput = sInput & vbNewLine
                _writer.Write(sInput)


                o.BankSavedFileName = FileName
                o.Save()
            End If
        Next cnt


        _writer.Close()

        ' Same reset and two-step commit as in the HUF export.
        o_dev.TransferTotalDEV = 0
        o_dev.TransferCount = 0
        o_dev.TransferTotalHUF = 0
        o_dev.BankInformation = Nothing
        o_dev.Save()

        e.PopupWindow.View.ObjectSpace.CommitChanges()
        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Replaces the Hungarian accented vowels listed below with their plain letters, one character
    ''' at a time, and keeps every other character; e.g. "Győr Út" becomes "Gyor Ut". The output has
    ''' the same length as the input, so padded widths stay intact. Nothing or an empty string
    ''' yields an empty string, since Len returns 0 for both.
    ''' </summary>
    Private Function ANSITo852(ByVal S As String) As String
        Dim strOutput As String = ""
        Dim strLength, i As Integer
        Dim c As String

        strLength = Len(S)

        For i = 1 To strLength
            c = Mid(S, i, 1)

            Select Case c
                Case "ö"
                    c = "o"
                Case "ó"
                    c = "o"
                Case "ű"
                    c = "u"
                Case "ú"
                    c = "u"
                Case "ő"
                    c = "o"
                Case "á"
                    c = "a"
                Case "é"
                    c = "e"
                Case "í"
                    c = "i"
                Case "ü"
                    c = "u"
                Case "Ó"
                    c = "O"
                Case "Ű"
                    c = "U"
                Case "Ú"
                    c = "U"
                Case "Ő"
                    c = "O"
                Case "Á"
                    c = "A"
                Case "É"
                    c = "E"
                Case "Í"
                    c = "I"
                Case "Ü"
                    c = "U"
                Case "Ö"
                    c = "O"

            End Select
            strOutput = strOutput & c
        Next i

        Return strOutput
    End Function

    ''' <summary>
    ''' Closing the popup without exporting releases the frozen selection.
    ''' </summary>
    Private Sub aSaveElectraHUF_Cancel(sender As Object, e As System.EventArgs) Handles aSaveElectraHUF.Cancel
        _noselect = False
    End Sub
    ''' <summary>
    ''' Prepares the popup for both the HUF and the foreign-currency export. It checks that all
    ''' selected rows share one own company, then reuses or creates the BankParameterDEV whose
    ''' currency is HUF. It fills that record with the selection's totals and shows it in a detail
    ''' view of a separate object space.
    ''' </summary>
    Private Sub aSaveElectraHUF_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSaveElectraHUF.CustomizePopupWindowParams
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim os1 As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Me.Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o_DEV As BankParameterDEV
        Dim oi As RegistryBankTransferView
        Dim cnt As Long

        Dim i_sumamount_DEV, i_sumamount_HUF As Double
        i_sumamount_DEV = 0
        i_sumamount_HUF = 0

        ' Mixed own companies stop the action with a user-visible message before anything is
        ' changed.
        If IsSameCustomerFrom(_selection) = False Then
            Throw New DevExpress.ExpressApp.UserFriendlyException("Csak azonos Saját cég esetén választható ez a funkció!")
        End If

        ' Persistence validation is off only around the commit below, so the record can be saved
        ' with totals before the user fills in the rest; it is switched back on right after.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)


        ' The True argument makes the search include objects not yet committed in this object
        ' space. A missing record is created once and then found again by later exports.
        o_DEV = os.FindObject(Of BankParameterDEV)(DevExpress.Data.Filtering.CriteriaOperator.Parse("CurrencyName.ShortName='HUF'"), True)

        If o_DEV Is Nothing Then
            o_DEV = os.CreateObject(Of BankParameterDEV)()
        End If

        o_DEV.DateExecution = Now
        o_DEV.TransferTotalDEV = 0
        o_DEV.TransferCount = 0
        o_DEV.TransferTotalHUF = 0

        ' TransferCount counts every selected row, blocked ones included, while the totals below
        ' add only unblocked rows. For example, rows of 100, 200 and a blocked 50 give a count of
        ' 3 and a total of 300.
        o_DEV.TransferCount = _selection.Count
        o_DEV.CustomFileName = ""
        For cnt = 0 To _selection.Count - 1
            oi = TryCast(_selection.Item(cnt), RegistryBankTransferView)
            If oi.IsBlocked = False Then
                ' CustomersFrom is copied from the first row only when that row is not blocked.
                If cnt = 0 Then
                    o_DEV.CustomersFrom = oi.RegistryHeader.CustomersFrom
                End If
                i_sumamount_HUF = i_sumamount_HUF + oi.AmountHUF
                i_sumamount_DEV = i_sumamount_DEV + oi.AmountDEV
            End If
        Next cnt

        o_DEV.TransferTotalDEV = i_sumamount_DEV
        o_DEV.TransferTotalHUF = i_sumamount_HUF

        ' The selection is frozen before the commit and stays frozen until the popup is cancelled
        ' or executed.
        _noselect = True
        o_DEV.Save()
        os.CommitChanges()

        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
        ' The committed record is re-fetched in os1 so the popup edits it in its own object space.
        ' The export methods later commit that space through e.PopupWindow.View.ObjectSpace.
        Dim o1_DEV As BankParameterDEV = os1.GetObject(Of BankParameterDEV)(o_DEV)
        e.View = Application.CreateDetailView(os1, "BankParameterDEV_DetailView", False, o1_DEV)

    End Sub

    ''' <summary>
    ''' Exports, then empties and unfreezes the selection and refreshes the list so the stamped rows
    ''' reload.
    ''' </summary>
    Private Sub aSaveElectraHUF_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aSaveElectraHUF.Execute
        DownloadToMKBHUF(Me.View, e)
        _selection.Clear()
        _noselect = False
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub
    Private Sub aSaveElectraDEV_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aSaveElectraDEV.Execute
        DownloadToMKBDEV(Me.View, e)
        _selection.Clear()
        _noselect = False
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub
    ''' <summary>
    ''' Returns True when every row has the same CustomersFrom Oid as the first row, and stops at
    ''' the first mismatch. A single-row list returns True.
    ''' </summary>
    Private Function IsSameCustomerFrom(ByVal _selection As ArrayList) As Boolean
        Dim oOne As RegistryBankTransferView
        IsSameCustomerFrom = True
        oOne = TryCast(_selection.Item(0), RegistryBankTransferView)
        For i As Integer = 1 To _selection.Count - 1
            ' Later items are reached late-bound through the ArrayList, so their RegistryHeader is
            ' resolved at run time.
            If oOne.RegistryHeader.CustomersFrom.Oid <> _selection.Item(i).RegistryHeader.CustomersFrom.Oid Then
                Return False
            End If
        Next
    End Function
    Private Sub aSaveElectraDEV_Cancel(sender As Object, e As EventArgs) Handles aSaveElectraDEV.Cancel
        _noselect = False
    End Sub

    ''' <summary>
    ''' The foreign-currency export shares the HUF popup setup, including the HUF-filtered parameter
    ''' record.
    ''' </summary>
    Private Sub aSaveElectraDEV_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aSaveElectraDEV.CustomizePopupWindowParams
        aSaveElectraHUF_CustomizePopupWindowParams(sender, e)
    End Sub

    ''' <summary>
    ''' Runs the Save-context rules on the dialog's selected objects; ValidateAll throws when a rule
    ''' fails, which stops the accept.
    ''' </summary>
    Private Sub AcceptAction_Executing(sender As Object, e As CancelEventArgs)
        Validator.RuleSet.ValidateAll(Me.View.ObjectSpace, Me.View.SelectedObjects, DefaultContexts.Save)
    End Sub

    ''' <summary>
    ''' Mirrors the list view's current selection into _selection unless an export popup has frozen
    ''' it. The whole list is rebuilt on each change, so its order follows View.SelectedObjects.
    ''' </summary>
    Private Sub view_SelectionChanged(sender As Object, e As EventArgs)
        Dim oc As RegistryBankTransferView
        If Me.View.Id Like "RegistryBankTransfer_ListView*" And _noselect = False Then

            _selection.Clear()
            For Each oc In Me.View.SelectedObjects
                _selection.Add(oc)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Clears BankSavedFileName to an empty string on every selected row. It reads
    ''' View.SelectedObjects rather than _selection and commits through the view's object space.
    ''' </summary>
    Private Sub aBackFromPackage_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aBackFromPackage.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o_dev As RegistryBankTransfer
        Dim cnt As Integer

        For cnt = 0 To Me.View.SelectedObjects.Count - 1
            o_dev = os.GetObjectByKey(Of RegistryBankTransfer)(TryCast(Me.View.SelectedObjects(cnt), RegistryBankTransferView).Oid)
            o_dev.BankSavedFileName = ""
            o_dev.Save()
        Next

        Me.View.ObjectSpace.CommitChanges()
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()

    End Sub
    ''' <summary>
    ''' Opens the invoice header of the first selected row in a new object space. Nothing opens when
    ''' that row is not a RegistryBankTransferView or its Oid matches no RegistryBankTransfer.
    ''' </summary>
    Private Sub aViewRegistry_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewRegistry.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim os1 As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Me.Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o As RegistryBankTransfer
        Dim oRegistryHeader As RegistryHeader
        Dim oi As RegistryBankTransferView = TryCast(Me.View.SelectedObjects(0), RegistryBankTransferView)

        If Not oi Is Nothing Then
            o = os.GetObjectByKey(Of RegistryBankTransfer)(oi.Oid)
            If Not o Is Nothing Then
                oRegistryHeader = os1.GetObject(Of RegistryHeader)(o.RegistryHeader)
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os1, "RegistryHeader_DetailView_BankTransfer", False, oRegistryHeader)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Builds an unsaved GLBankDivide in a new object space as the input for aBankDivide_Execute.
    ''' It is prefilled with the first selected package's amounts, currency code and note.
    ''' </summary>
    Private Sub aBankDivide_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aBankDivide.CustomizePopupWindowParams
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o As GLBankDivide = os.CreateObject(Of GLBankDivide)()
        Dim o1 As RegistryBankTransfer = os.GetObjectByKey(Of RegistryBankTransfer)(TryCast(Me.View.SelectedObjects(0), RegistryBankTransferView).Oid)

        o.RegistryBankTransfer_AmountDEV = o1.AmountDEV
        o.RegistryBankTransfer_AmountHUF = o1.AmountHUF
        o.RegistryBankTransfer_RegistryHeader_CurrencyName = o1.RegistryHeader.F_CurrencyName.ShortName
        o.Note = o1.Note

        e.View = Application.CreateDetailView(os, "GLBankDivide_DetailView", False, o)
    End Sub
    ''' <summary>
    ''' Splits the first selected package: a new RegistryBankTransfer on the same header receives
    ''' part of the amount, and the original keeps the rest. In each branch the two packages
    ''' together hold the original amounts.
    ''' </summary>
    Private Sub aBankDivide_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aBankDivide.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o As GLBankDivide = TryCast(e.PopupWindow.View.SelectedObjects(0), GLBankDivide)
        Dim oi As Guid = TryCast(Me.View.SelectedObjects(0), RegistryBankTransferView).Oid
        Dim o1 As RegistryBankTransfer = os.GetObjectByKey(Of RegistryBankTransfer)(oi)
        Dim o_save As RegistryBankTransfer

        ' Splitting is refused while the header's bank packages do not cover its full amount.
        If (o1.RegistryHeader.BruttoAmountRemainingBank <> 0) Then
            Throw New Exception("*A számla banki csomagjai nem fedik a számla teljes összegét, kérem ellenőrizze!")
        End If

        '0, DEV
        If o.AmountDEV > o1.AmountDEV Or o.AmountHUF > o1.AmountHUF Then
            ' Requested amounts larger than the package in either currency are rejected.
            Throw New Exception("*A megadott adatok meghaladják a csomag értékét!")
        End If

        '1, Százalék alapján
        If o.AmountPercent > 0 Then
            ' A positive percentage takes priority over the entered amounts; e.g. 25 % of 10000
            ' HUF gives a new package of 2500 and leaves 7500. For a foreign invoice, the foreign
            ' amount is split and the new HUF amount is recomputed from the header rate: 25 % of
            ' 100 at rate 390 gives 25 and 9750.
            o_save = os.CreateObject(Of RegistryBankTransfer)()
            o_save.RegistryHeader = o1.RegistryHeader
            o_save.AmountHUF = Math.Round(o1.AmountHUF * ((o.AmountPercent) / 100), 0, MidpointRounding.AwayFromZero)
            If Not o1.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                o_save.AmountDEV = Math.Round(o1.AmountDEV * ((o.AmountPercent) / 100), 0, MidpointRounding.AwayFromZero)
                o_save.AmountHUF = Math.Round(o_save.AmountDEV * o1.RegistryHeader.F_CurrencyRate, 0, MidpointRounding.AwayFromZero)
            End If
            o_save.DatePayment = o.DatePayment
            o_save.Note = o.Note
            o_save.Save()
            o1.AmountHUF = o1.AmountHUF - o_save.AmountHUF
            If Not o1.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                o1.AmountDEV = o1.AmountDEV - o_save.AmountDEV
            End If
            o1.Save()
        Else
            'Ha a számla HUF volt és HUF csomagot adtunk meg
            If o1.RegistryHeader.F_CurrencyName.ShortName = "HUF" And o.AmountHUF > 0 Then

                ' For a HUF invoice with a positive HUF amount, the entered amount moves to the
                ' new package without rounding.
                o_save = os.CreateObject(Of RegistryBankTransfer)()
                o_save.RegistryHeader = o1.RegistryHeader
                o_save.AmountHUF = o.AmountHUF
                o_save.DatePayment = o.DatePayment
                o_save.Note = o.Note
                o_save.Save()

                o1.AmountHUF = o1.AmountHUF - o_save.AmountHUF
                o1.Save()

            Else  'Devizás csomag hozzáadása
                ' Any other case, including a HUF invoice with no HUF amount entered, splits by
                ' the foreign amount. Its HUF value is the foreign amount times the header rate
                ' without rounding, and both amounts are subtracted from the original.
                o_save = os.CreateObject(Of RegistryBankTransfer)()
                o_save.RegistryHeader = o1.RegistryHeader
                o_save.AmountDEV = o.AmountDEV
                o_save.AmountHUF = o_save.AmountDEV * o1.RegistryHeader.F_CurrencyRate
                o_save.DatePayment = o.DatePayment
                o_save.Note = o.Note
                o_save.Save()

                o1.AmountHUF = o1.AmountHUF - o_save.AmountHUF
                o1.AmountDEV = o1.AmountDEV - o_save.AmountDEV
                o1.Save()
            End If

        End If
        ' All edits from the chosen branch are committed together, then the list reloads.
        os.CommitChanges()
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub

   ''' <summary>
   ''' Merges selected packages into the first selected one. Rows of the same header have their
   ''' amounts added to it and are deleted, while rows of other headers are left as they are. For
   ''' example, 100, 50 and 30 HUF on one header leave a single package of 180.
   ''' </summary>
   Private Sub aBankMerge_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aBankMerge.Execute

        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o As RegistryBankTransfer = Nothing
        Dim oSum As RegistryBankTransfer = Nothing
        Dim oArr As ArrayList = New ArrayList

        Dim sum_huf, sum_dev As Double

        sum_huf = 0
        sum_dev = 0

        oArr.Clear()
        If _selection Is Nothing Or _selection.Count <= 0 Then
            Exit Sub
        End If
        Dim x_oid As Guid
        For cnt As Integer = 0 To _selection.Count - 1
            x_oid = TryCast(_selection(cnt), RegistryBankTransferView).Oid
            If cnt = 0 Then
                oSum = os.GetObjectByKey(Of RegistryBankTransfer)(x_oid)
            Else
                o = os.GetObjectByKey(Of RegistryBankTransfer)(x_oid)
                If o.RegistryHeader.Oid = oSum.RegistryHeader.Oid Then
                    sum_dev = sum_dev + o.AmountDEV
                    sum_huf = sum_huf + o.AmountHUF
                    oArr.Add(o)
                End If

            End If

        Next
        ' The sums are added after the loop, so oSum is changed once.
        oSum.AmountHUF = oSum.AmountHUF + sum_huf
        oSum.AmountDEV = oSum.AmountDEV + sum_dev

        ' Deletion happens after the sums are taken and is committed together with them.
        For idx As Integer = 0 To oArr.Count - 1
            os.Delete(oArr(idx))
        Next

        os.CommitChanges()
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub
   
    ''' <summary>
    ''' Opens the attachments of the first selected row's invoice, identified by own company,
    ''' partner and document number.
    ''' </summary>
    Private Sub aViewAttachments_Bank_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewAttachments_Bank.Execute
        Dim oi As RegistryBankTransferView = TryCast(Me.View.SelectedObjects.Item(0), RegistryBankTransferView)

        Dim CustomersFrom As CustomersFrom = oi.RegistryHeader.CustomersFrom
        Dim Customers As Customers = oi.RegistryHeader.Customers
        Dim DocumentNumber As String = oi.RegistryHeader.DocumentNumber

        ViewAttachments.ViewAttachments(CType(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace), Me.Frame, CustomersFrom, Customers, DocumentNumber, "", Nothing)

    End Sub
    ''' <summary>
    ''' Prefills a new GLBankPrepareName in its own object space from the first selected row, when
    ''' that row already has a name.
    ''' </summary>
    Private Sub aBankPrepareName_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aBankPrepareName.CustomizePopupWindowParams
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Me.Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim oi As RegistryBankTransferView = TryCast(Me.View.SelectedObjects(0), RegistryBankTransferView)

        Dim o As GLBankPrepareName = os.CreateObject(Of GLBankPrepareName)()
        If Not oi.BankPrepareName Is Nothing Then
            o.BankPrepareName = oi.BankPrepareName
        End If

        e.View = Me.Application.CreateDetailView(os, "GLBankPrepareName_DetailView", False, o)
    End Sub

    ''' <summary>
    ''' Writes the chosen name to every selected row, not only the first, and commits through the
    ''' view's object space.
    ''' </summary>
    Private Sub aBankPrepareName_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aBankPrepareName.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o As GLBankPrepareName = TryCast(e.PopupWindow.View.SelectedObjects(0), GLBankPrepareName)
        Dim o1 As RegistryBankTransfer
        Dim cnt As Integer
        For cnt = 0 To Me.View.SelectedObjects.Count - 1
            o1 = os.GetObjectByKey(Of RegistryBankTransfer)(TryCast(Me.View.SelectedObjects(cnt), RegistryBankTransferView).Oid)
            o1.BankPrepareName = o.BankPrepareName
            o1.Save()
        Next


        Me.View.ObjectSpace.CommitChanges()
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub
    ''' <summary>
    ''' Shows an empty BankNoTransferPopup in its own object space for entering a description.
    ''' </summary>
    Private Sub aBankNoTransfer_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aBankNoTransfer.CustomizePopupWindowParams
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim o As BankNoTransferPopup = os.CreateObject(Of BankNoTransferPopup)()

        e.View = Application.CreateDetailView(os, "BankNoTransferPopup_DetailView", False, o)

    End Sub

    ''' <summary>
    ''' Stamps every row in _selection with the entered description in place of a file name. It
    ''' works through a separate UnitOfWork on the view's data layer, so this commit does not
    ''' include pending changes in the view's object space. The refresh then loads the new values.
    ''' </summary>
    Private Sub aBankNoTransfer_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aBankNoTransfer.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim uow As DevExpress.Xpo.UnitOfWork = New DevExpress.Xpo.UnitOfWork(os.Session.DataLayer)

        Dim oi As RegistryBankTransfer
        Dim cnt As Long = 0
        Dim o As BankNoTransferPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), BankNoTransferPopup)

        If _selection Is Nothing Or _selection.Count <= 0 Then
            Exit Sub
        End If
        For cnt = 0 To _selection.Count - 1
            oi = uow.GetObjectByKey(Of RegistryBankTransfer)(TryCast(_selection(cnt), RegistryBankTransferView).Oid)
            oi.BankSavedFileName = o.Description
        Next

        uow.CommitChanges()

        _selection.Clear()
        _noselect = False
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub
    ''' <summary>
    ''' Opens the PDCI detail of the first selected row's invoice as a receivable, in a new object
    ''' space.
    ''' </summary>
    Private Sub aViewPDCI_Bank_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewPDCI_Bank.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)

        Dim oi As RegistryBankTransferView = TryCast(Me.View.SelectedObjects.Item(0), RegistryBankTransferView)

        Dim CustomersFrom As CustomersFrom = oi.RegistryHeader.CustomersFrom
        Dim Customers As Customers = oi.RegistryHeader.Customers
        Dim DocumentNumber As String = oi.RegistryHeader.DocumentNumber

        Call ViewPDCI.ViewPDCIDetail(os, Application, e, CustomersFrom, Customers, ePartnerType.eReceivables, DocumentNumber)
    End Sub
    End Class
