Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Win.SystemModule
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.[Module].DocumentControlActions
Imports DevExpress.XtraRichEdit
Imports System.IO


''' <summary>
''' View controller for outgoing offers. It fills the offer's rich-text body with mail-merge
''' data, inserts the offer rows as an RTF table at the cursor, restores the body template, and
''' mails the offer report as a PDF through Outlook.
''' </summary>
Public Class OfferOutVC
    Inherits OffersOutVC

    'Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    Friend WithEvents aInsertGridToRTFCurrentPos_OfferOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRestoreDocumentTemplate_OfferOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aReplaceValueDocumentTemplate_OfferOut As DevExpress.ExpressApp.Actions.SimpleAction

    Dim _RichEditControl As DevExpress.XtraRichEdit.RichEditControl
    Dim _GridListEditor As GridListEditor
    Dim _Grid As DevExpress.XtraGrid.Views.Grid.GridView
    Private _OfferOutHeader As OfferOutHeader

    'NOTA: el Diseñador de componentes necesita el siguiente procedimiento
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Necesario para admitir el Diseñador de componentes de Windows.Forms
        Container.Add(Me)
    End Sub

    'Framework reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de componentes
    'Se puede modificar usando el Diseñador de componentes.
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aInsertGridToRTFCurrentPos_OfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aRestoreDocumentTemplate_OfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aReplaceValueDocumentTemplate_OfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aInsertGridToRTFCurrentPos_OfferOut
        '
        Me.aInsertGridToRTFCurrentPos_OfferOut.Caption = "Insert grid Current position"
        Me.aInsertGridToRTFCurrentPos_OfferOut.Category = ""
        Me.aInsertGridToRTFCurrentPos_OfferOut.ConfirmationMessage = Nothing
        Me.aInsertGridToRTFCurrentPos_OfferOut.Id = "aInsertGridToRTFCurrentPos_OfferOut"
        Me.aInsertGridToRTFCurrentPos_OfferOut.ImageName = "paste"
        Me.aInsertGridToRTFCurrentPos_OfferOut.TargetViewId = "OfferOutHeader_DetailView"
        Me.aInsertGridToRTFCurrentPos_OfferOut.ToolTip = Nothing
        '
        'aRestoreDocumentTemplate_OfferOut
        '
        Me.aRestoreDocumentTemplate_OfferOut.Caption = "aRestoreDocumentTemplate_OfferOut"
        Me.aRestoreDocumentTemplate_OfferOut.Category = "aRestoreDocumentTemplate_OfferOut"
        Me.aRestoreDocumentTemplate_OfferOut.ConfirmationMessage = Nothing
        Me.aRestoreDocumentTemplate_OfferOut.Id = "aRestoreDocumentTemplate_OfferOut"
        Me.aRestoreDocumentTemplate_OfferOut.TargetObjectType = GetType(AlroNix.[Module].OfferOutHeader)
        Me.aRestoreDocumentTemplate_OfferOut.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aRestoreDocumentTemplate_OfferOut.ToolTip = Nothing
        Me.aRestoreDocumentTemplate_OfferOut.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aReplaceValueDocumentTemplate_OfferOut
        '
        Me.aReplaceValueDocumentTemplate_OfferOut.Caption = "aReplaceValueDocumentTemplate_OfferOut"
        Me.aReplaceValueDocumentTemplate_OfferOut.Category = "aReplaceValueDocumentTemplate_OfferOut"
        Me.aReplaceValueDocumentTemplate_OfferOut.ConfirmationMessage = Nothing
        Me.aReplaceValueDocumentTemplate_OfferOut.Id = "aReplaceValueDocumentTemplate_OfferOut"
        Me.aReplaceValueDocumentTemplate_OfferOut.TargetObjectType = GetType(AlroNix.[Module].OfferOutHeader)
        Me.aReplaceValueDocumentTemplate_OfferOut.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aReplaceValueDocumentTemplate_OfferOut.ToolTip = Nothing
        Me.aReplaceValueDocumentTemplate_OfferOut.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent() 'designer
        ' Called after InitializeComponent because the actions it registers are created there.
        RegisterActions(Me.components) 'designer
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        'kikapcsoljuk mert így nem törli mentés nélkül kimenetkor
        Frame.GetController(Of OfferOutVC).aReplaceValueDocumentTemplate_OfferOut.Active("") = False

        If View.Id = "OfferOutHeader_OfferOutRows_ListView" Then
            'kikapcsoljuk a View-be kattintás miatti kikapcsolódást - Ez azért kellett hogy ne kelljen 2 podigra kattintani ha épp ezen a nézeten vagyunk és lefelé akarunk navigálni
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = False
            Frame.GetController(Of OpenObjectController).Active("") = False
        End If
        ' The pattern has no Like wildcards, so this is an exact comparison with the View.Id.
        If View.Id Like "OrderInHeaderFromOfferOutRowsHeader_OrderInHeaderFromOfferOutRowsRows_ListView" Then
            'kikapcsoljuk a View-be kattintás miatti kikapcsolódást - Ez azért kellett hogy ne kelljen 2 podigra kattintani ha épp ezen a nézeten vagyunk és lefelé akarunk navigálni
            Frame.GetController(Of OpenObjectController).Active("") = False
        End If

        If View.Id = "OfferOutHeader_DetailView" Then
            ' Kept for RichEditContolViewItem_ControlCreated, which fills the mail-merge data
            ' from it. It is set only in the offer detail view, so in other views the field
            ' keeps whatever it held before.
            _OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
        End If

        If View.Id = "OffersOutParameters_DetailView" Then

        End If

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "OfferOutHeader_OfferOutRows_ListView" Then
            'kikapcsoljuk a View-be kattintás miatti kikapcsolódást - Ez azért kellett hogy ne kelljen 2 podigra kattintani ha épp ezen a nézeten vagyunk és lefelé akarunk navigálni
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = True
            Frame.GetController(Of OpenObjectController).Active("") = True
        End If
        If View.Id Like "OrderInHeaderFromOfferOutRowsHeader_OrderInHeaderFromOfferOutRowsRows_ListView" Then
            'kikapcsoljuk a View-be kattintás miatti kikapcsolódást - Ez azért kellett hogy ne kelljen 2 podigra kattintani ha épp ezen a nézeten vagyunk és lefelé akarunk navigálni
            Frame.GetController(Of OpenObjectController).Active("") = True
        End If

    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        If View.Id = "OfferOutHeader_DetailView" Then
            Dim _DV As DetailView = TryCast(View, DetailView)
            Dim _ViewItem As ViewItem = _DV.FindItem("DocumentBody")
            If _ViewItem IsNot Nothing Then
                AddHandler _ViewItem.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated
            End If
        End If

        If View.Id = "OfferOutParameters_DetailView" Then
            Dim _DV As DetailView = TryCast(View, DetailView)
            Dim _ViewItem As ViewItem = _DV.FindItem("DocumentBody")
            If _ViewItem IsNot Nothing Then
                AddHandler _ViewItem.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated
            End If
        End If

        ' Selecting all rows has to wait until the grid control has a window handle, so the
        ' work is hooked to HandleCreated.
        If View.Id Like "OrderInHeaderFromOfferOutRowsHeader_OrderInHeaderFromOfferOutRowsRows_ListView" Then
            Dim _LV As ListView = CType(View, ListView)
            _GridListEditor = TryCast(_LV.Editor, GridListEditor)
            _Grid = _GridListEditor.GridView
            AddHandler _Grid.GridControl.HandleCreated, AddressOf Grid_HandleCreated
        End If
    End Sub

    Private Sub CreatePDFAndSendToDefaultMailClient()
        Dim _XpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _OfferOutHeader As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
        Dim _ReportData As ReportData = Nothing

        'OUTLOK DLL referencia
        'VS2013 -ból használja az OUTLOOK COM-okat a 
        'Microsoft Office 15 Obejct Library v?.& DLL-eket
        'Csak az egyik támogatott egyszerre
        'Azonban Nugetből telepíthető VS2015 támogatott változata is ezeknek
        'A jelenlegi cég nem ismeri az érintett nuget csomagot
        'Ezért saját maguk (OUTLOOK) DLL-jét raktam bele 
        Dim _Outlook As New Microsoft.Office.Interop.Outlook.Application
        Dim _NameSpace As Microsoft.Office.Interop.Outlook.NameSpace

        Dim _Mail As Microsoft.Office.Interop.Outlook.MailItem
        Dim _Recipients As Microsoft.Office.Interop.Outlook.Recipients
        Dim _Recipient As Microsoft.Office.Interop.Outlook.Recipient
        Dim _Attachments As Microsoft.Office.Interop.Outlook.Attachments
        Dim _Attachment As Microsoft.Office.Interop.Outlook.Attachment

        ' Get the namespace and MAPI Logon.
        _NameSpace = _Outlook.GetNamespace("MAPI")
        ' Logs on to the default profile without a dialog and in a new session. Logon(Profile,
        ' Password, ShowDialog, NewSession) is the Outlook signature used here.
        _NameSpace.Logon(, , False, True)

        If _OfferOutHeader IsNot Nothing Then
            If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem IsNot Nothing Then
                ' Totals are recalculated and committed before the report loads, so the report
                ' reads stored data that matches the header.
                If _OfferOutHeader.IsEditable Then
                    'Kalkulálod
                    _OfferOutHeader.RecalculateOfferOut(_OfferOutHeader, _XpObjectSpace)
                    _XpObjectSpace.CommitChanges()
                End If

                ' Print choice "0" selects ReportData and "1" selects ReportData1. Any other
                ' value leaves _ReportData Nothing, and nothing is exported or mailed.
                If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem.Data = "0" Then
                    _ReportData = _OfferOutHeader.OfferOutParameters.ReportData
                End If

                If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem.Data = "1" Then
                    _ReportData = _OfferOutHeader.OfferOutParameters.ReportData1
                End If
            Else
                ' The exception is thrown after the Outlook logon, so the session already
                ' exists when no print type is selected.
                Throw New Exception("*Nincs nyomtatvány típus kiválasztva!")
            End If

            If _ReportData IsNot Nothing Then
                Dim _Report As XafReport
                _Report = _ReportData.LoadReport(_XpObjectSpace)

                'Stringbe létrehozzuk a filter String-et összefűzve 
                Dim _Filter As String
                ' Restricts the report to this offer's rows by its Oid, quoted as a string
                ' literal in the criteria.
                _Filter = "[OfferOutHeader.Oid]='" & _OfferOutHeader.Oid.ToString & "'"
                'Riportnak és átadjuk a Criteria Stringet
                _Report.FilterString = _Filter

                'Elérési út, 
                Dim _Path As String
                ' The file is named after the document number, cleaned up by CorrectFileName,
                ' in the user's temp folder. FileMode.Create overwrites an earlier export of
                ' the same offer.
                _Path = Path.GetTempPath() & GeneralFunction.CorrectFileName(_OfferOutHeader.DocumentNumber) & ".pdf"

                Dim _FileStream As New FileStream(_Path, FileMode.Create)
                _Report.ExportToPdf(_FileStream)
                ' The stream is closed before the attachment is added so that Outlook can read
                ' the complete file.
                _FileStream.Close()

                Try
                    ' Create the new mail item.
                    _Mail = _Outlook.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)
                    _Mail.Subject = "ÁRAJÁNLAT"

                    ' attachment
                    _Attachments = _Mail.Attachments
                    _Attachment = _Attachments.Add(_Path, , ,)

                    ' Add a recipient
                    _Recipients = _Mail.Recipients

                    ' Change the recipient in the next line if necessary
                    _Recipient = _Recipients.Add(_OfferOutHeader.Contact.Email)

                    _Recipient.Resolve()

                    ' Display the message
                    If _Recipient.Resolved Then

                        ' Display(True) shows the mail modally, so this call returns only
                        ' after the user closes the mail window.
                        _Mail.Display(True)
                    Else
                        MessageBox.Show("There is no such record in your address book.")
                    End If

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "An exception is occured in the code of add-in.")
                Finally
                    ' The COM wrappers are released in reverse order of creation. Locals that
                    ' were never assigned are Nothing and are skipped.
                    If Not IsNothing(_Recipient) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(_Recipient) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_Recipient)
                    If Not IsNothing(_Recipients) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(_Recipients) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_Recipients)
                    If Not IsNothing(_Mail) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(_Mail) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_Mail)
                End Try
            End If
        End If
    End Sub

    Private Sub RichEditContolViewItem_ControlCreated(sender As Object, e As EventArgs)

        Dim _VI As ViewItem = TryCast(sender, ViewItem)

        Dim _V As Object = _VI.Control

        Dim _RTFEditor As RichEditUserControl = TryCast(_V, RichEditUserControl)
        ' Assumes the DocumentBody item's control is a RichEditUserControl. The control is
        ' kept in a field for the insert-table action.
        _RichEditControl = TryCast(_V, RichEditUserControl).RichEditControl

        _RichEditControl.BeginUpdate()
        'Levelező listából
        Dim _ILC As DevExpress.XtraBars.BarItemLink
        Dim _MailMergforData As IList(Of OfferOutRTF) = New List(Of OfferOutRTF)

        Dim _OfferOutRTF As New OfferOutRTF
        If _OfferOutHeader IsNot Nothing Then
            ' CustomersFrom is cast to Customers to reach the VAT fields. Address1 is checked
            ' for Nothing below, and a missing address fills every address field with the
            ' fixed "Nincs beállítva" text.
            _OfferOutRTF.Sajátcég_Adószám = _OfferOutHeader.CustomersFrom.VATNumber
            _OfferOutRTF.Sajátcég_Adószám_EU = _OfferOutHeader.CustomersFrom.VATNumberEU

            If _OfferOutHeader.CustomersFrom.Address1 IsNot Nothing Then
                _OfferOutRTF.Sajátcég_Irányítószám = _OfferOutHeader.CustomersFrom.Address1.ZipPostal
                _OfferOutRTF.Sajátcég_Ország = _OfferOutHeader.CustomersFrom.Address1.Country.Name
                _OfferOutRTF.Sajátcég_Utca = _OfferOutHeader.CustomersFrom.Address1.Street
                _OfferOutRTF.Sajátcég_Város = _OfferOutHeader.CustomersFrom.Address1.City
            Else
                _OfferOutRTF.Sajátcég_Irányítószám = "Nincs beállítva"
                _OfferOutRTF.Sajátcég_Ország = "Nincs beállítva"
                _OfferOutRTF.Sajátcég_Utca = "Nincs beállítva"
                _OfferOutRTF.Sajátcég_Város = "Nincs beállítva"
            End If
            _OfferOutRTF.Sajátcég_Teljesnév = _OfferOutHeader.CustomersFrom.FullName
            '
            _OfferOutRTF.Partner_Adószám = _OfferOutHeader.Customers.VATNumber
            _OfferOutRTF.Partner_Adószám_EU = _OfferOutHeader.Customers.VATNumberEU

            If _OfferOutHeader.Customers.Address1 IsNot Nothing Then
                _OfferOutRTF.Partner_Irányítószám = _OfferOutHeader.Customers.Address1.ZipPostal
                _OfferOutRTF.Partner_Ország = _OfferOutHeader.Customers.Address1.Country.Name
                _OfferOutRTF.Partner_Utca = _OfferOutHeader.Customers.Address1.Street
                _OfferOutRTF.Partner_Város = _OfferOutHeader.Customers.Address1.City
            Else
                _OfferOutRTF.Partner_Irányítószám = "Nincs beállítva"
                _OfferOutRTF.Partner_Ország = "Nincs beállítva"
                _OfferOutRTF.Partner_Utca = "Nincs beállítva"
                _OfferOutRTF.Partner_Város = "Nincs beállítva"
            End If
            _OfferOutRTF.Partner_Teljesnév = _OfferOutHeader.Customers.FullName
            '
            If _OfferOutHeader.Contact IsNot Nothing Then
                _OfferOutRTF.Kapcsolat_Teljesnév = _OfferOutHeader.Contact.FullName
                ' Only the first phone number is used. With no phone numbers the mobile field
                ' stays empty.
                If _OfferOutHeader.Contact.PhoneNumbers.Count > 0 Then
                    _OfferOutRTF.Kapcsolat_Mobil = _OfferOutHeader.Contact.PhoneNumbers(0).Number
                End If
                _OfferOutRTF.Kapcsolat_Email = _OfferOutHeader.Contact.Email
            End If
            _OfferOutRTF.Ajánlat_Dokumentum_Sorszám = _OfferOutHeader.DocumentNumber
        End If
        _MailMergforData.Add(_OfferOutRTF)

        ' The mail-merge source always holds exactly one record. When no offer header is
        ' known, as in the parameters view, that record is empty.
        _RichEditControl.Options.MailMerge.DataSource = _MailMergforData
        _RichEditControl.Update()
        _RichEditControl.UpdateCommandUI()
        ' The first EndUpdate applies the data source before the item links are touched. Each
        ' BeginUpdate here is paired with an EndUpdate, and removing either one leaves the
        ' control locked.
        _RichEditControl.EndUpdate()
        _RichEditControl.BeginUpdate()

        For Each _ILC In _RTFEditor.MailingInsertItemLink.ItemLinks
            Dim captions As String = _ILC.Item.Caption

            If captions = "" Then
            Else
            End If

            _ILC.Item.Caption = captions
        Next

        'Close Document update.
        _RichEditControl.EndUpdate()

    End Sub

    Private Sub Grid_HandleCreated(ByVal sender As Object, ByVal e As EventArgs)
        ' The handler unhooks itself so that SelectAll runs only once, even if the handle is
        ' recreated.
        RemoveHandler _Grid.GridControl.HandleCreated, AddressOf Grid_HandleCreated
        ' BeginInvoke posts SelectAll to the UI message queue, so it runs after HandleCreated
        ' returns instead of inside handle creation.
        _GridListEditor.Grid.BeginInvoke(New MethodInvoker(AddressOf SelectAll))
    End Sub
    Private Sub SelectAll()
        _Grid.SelectAll()
    End Sub

    Private Sub aInsertGridToRTFCurrentPos_OfferOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aInsertGridToRTFCurrentPos_OfferOut.Execute

        Dim _View As DetailView = CType(View, DetailView)
        Dim _OfferOutHeader As OfferOutHeader = TryCast(e.SelectedObjects(0), OfferOutHeader)
        Dim _XpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        'Ellenőrizzük a DocumentBody értéke bele van-e már írva a gridbe ha nincs akkor rag egy defaul értéket, 
        'hogy a replace parancs le tud futni 
        If _OfferOutHeader.DocumentBody Is Nothing Then
            _OfferOutHeader.DocumentBody = "{\rtf1\deff0{\fonttbl{\f0 Times New Roman;}}{\colortbl\red0\green0\blue0 ;\red0\green0\blue255 ;}{\*\listoverridetable}{\stylesheet {\ql\cf0 Normal;}{\*\cs1\cf0 Default Paragraph Font;}{\*\cs2\sbasedon1\cf0 Line Number;}{\*\cs3\ul\cf1 Hyperlink;}}\sectd\pard\plain\ql\f1\par\pard\plain\ql\f1\par\pard\plain\ql\f1\par\pard\plain\ql\f2\fs18\cf0\par\pard\plain\ql\f1\par}"

        End If
        _RichEditControl.BeginUpdate()
        ' Marks the cursor position with the tag that RTFTableCreator later replaces with the
        ' table. The RTF is read back right after so that the tag is part of DocumentBody
        ' before the color table is edited.
        _RichEditControl.Document.InsertText(_RichEditControl.Document.CaretPosition, "orderrows")
        _RichEditControl.EndUpdate()
        _OfferOutHeader.DocumentBody = _RichEditControl.Document.RtfText

        Dim InsertString As String
        'logika :
        '1.Lekérdezem mennyi a color az RTF-ben, 
        '2.BackColor-hoz hozzáadom en eggyel többet
        '3.Ha kész a rács kicserélem 
        '4. Clcbp borderrel
        Dim a_ColorNumber As Integer = 0

        ' Cuts the body down to the text between "{\colortbl" and the first closing brace
        ' after it, so the body must contain a color table group. For the default body this
        ' leaves "\red0\green0\blue0 ;\red0\green0\blue255 ;".
        Dim _A As String = _OfferOutHeader.DocumentBody.Remove(0, InStr(_OfferOutHeader.DocumentBody, "{\colortbl", CompareMethod.Binary) + "{\colortbl".Length - 1)
        _A = _A.Remove(InStr(_A, "}", CompareMethod.Binary) - 1)
        'Ez tartalmaz már minden bejegyzést.
        Dim _ColorArray() As String = _A.Split(";")
        Dim B As System.Text.StringBuilder
        B = New System.Text.StringBuilder
        B.Append("{\colortbl")
        For loopcounter As Integer = 0 To _ColorArray.Length - 2
            B.Append(_ColorArray(loopcounter) & ";")
        Next
        ' The grey entry is appended as the last index, 2 for the default body. Every run
        ' appends one more entry, even when the same color is already present.
        B.Append("\red240\green240\blue240 ;}")

        InsertString = "{\colortbl" & _A & "}"
        ' The whole original color table group is replaced as one exact string. Every
        ' identical occurrence in the body is replaced too.
        _OfferOutHeader.DocumentBody = _OfferOutHeader.DocumentBody.Replace(InsertString, B.ToString)

        Dim _pe As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("OfferOutRows"), ListPropertyEditor)
        Dim _lv As ListView = _pe.ListView
        ' If the OfferOutRows list view has not been created yet, the body keeps the tag text
        ' and the grey color table entry.
        If _lv IsNot Nothing Then
            Dim _Grid As GridListEditor
            Dim _GridView As DevExpress.XtraGrid.Views.Grid.GridView
            _Grid = TryCast(_lv.Editor, GridListEditor)
            _GridView = _Grid.GridView
            If _GridView IsNot Nothing Then
                ' The row shading passed here is 241,241,241, which is not the default, so its
                ' index comes from ColorTablereplacement. After the grey entry above, it is
                ' appended at the next index.
                _OfferOutHeader.DocumentBody = RTFTableCreator(_GridView, "orderrows", _OfferOutHeader.DocumentBody, "6", "Tahoma", "241,241,241")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Összeállítja a Word RTF file-ban a Táblázate usergrid alapján RTF adatokat és visszaadja Stringként, egyenlőre kézi beállításokkal. 
    ''' </summary>
    ''' <param name="_Grid">A XTRADevexpress Grid adszat, ami a tábla tartalmát adja</param>
    ''' <param name="_TaG">A tagname ami szerint a lekérdező utasítás a Word file-ban a mezőt kinyerésre kerül az adatbázisból.</param>
    ''' <param name="_DocumentBody">A Word file összes adata</param>
    ''' <param name="_FontSize">A Gridben megjelenő betűméret</param>
    ''' <param name="_FontType">A betűtípus megnevezése</param>
    Public Function RTFTableCreator(ByVal _Grid As DevExpress.XtraGrid.Views.Grid.GridView, _Tag As String, _DocumentBody As String, Optional _FontSize As String = "6", Optional _FontType As String = "Tahoma", Optional _RGB As String = "240,240,240") As String
        'Listázzuk ki az összes colortbl bejegyzést
        'Színösszehasonlítás futtatása, BST 
        'Üres RGB mentés 
        '240,240,240
        Dim _Return As String
        'Lekérdezem a DocumentBodyban található jelenleg beállított Color tablet 
        'Visszaadja a jelenleg megtalált legutolsó sorszámot a colortblben
        'Ha most adtam hozzá, akkor hozzáadom a colortabl-t 
        'Első körben szöveges formátumot építek fel 
        Dim _IrowbandBGColor As Integer 'RGB szín helye a colortblben
        'AZ RGB formátumú Colorokat kell átalakítanom megnézni az RTF-ben van-e olyan szín, ha van akkor annak a sorszáma,Ha nincs, akkor hozzáadom

        'Bővítem a ColorTablet a takarékosság kedvéért bele kell írni egy RGB if-et amiben vizsgálatra kerül a docbody. 
        If _RGB <> "240,240,240" Then
            Dim _TempStringArray As String() = ColorTablereplacement(_DocumentBody, _RGB)
            _IrowbandBGColor = Convert.ToInt32(_TempStringArray(0))
            _DocumentBody = _TempStringArray(1)
        Else
            ' 2 is the index the 240,240,240 entry gets when the color table held two entries
            ' before it was appended, as in the default body. Any other RGB goes through
            ' ColorTablereplacement, which looks up or appends the real index.
            _IrowbandBGColor = 2
        End If

        'Ha nincs egy sor se a a listban akkor nem teszunk semit
        If _Grid.DataRowCount > 0 Then
            'Betű méret beállítása Format String-es: 6 betű –> 12 
            Dim _LF As Integer = Convert.ToInt32(_FontSize) * 2
            Dim sb As System.Text.StringBuilder
            sb = New System.Text.StringBuilder
            'Igazításnál kulcsfontosságú a grid soreleje
            Dim _rowcount As Integer = _Grid.RowCount
            'Grid Sorainak a számlálója az adatbázis lekéráshoz - Ezt kell növelgetni 
            Dim _datarowcount As Integer = _Grid.DataRowCount
            'Grid oszlopainak a számlálója
            Dim _Columncount As Integer = _Grid.Columns.Count

            'Tábla generátor formátum szerinti elkészítése amilyen formától prgramozás feladatában ki lett dolgozva 
            Dim _Rowcountwrite As Integer = 0
            Dim _Borderaligncol As Integer = 0
            'Fejléc sor létrehozása
            sb.Append("\pard\plain\ql\par\trowd\irow" & _Rowcountwrite & "\irowband" & _Rowcountwrite & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")

            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                'Ez a változat elcsúszott vel
                sb.Append("\clvertalt\clcbpat2\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & i)
                If _Borderaligncol < i Then
                    _Borderaligncol = i
                End If
            Next

            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                sb.Append("\pard\plain\ql\intbl{\b\fs" & _LF & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.Columns.View.VisibleColumns.Item(i).Caption) & "}\b\cell")
            Next

            'szöveg sor lezárása
            sb.Append("\trowd\irow" & _Rowcountwrite & "\irowband" & _Rowcountwrite & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")

            For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                'Ez a változat elcsúszott vel
                'Apró hiba, nem jól íródik ki a csoportot jelző sor mert a clvertalt-nak átadódik a változó, nem stati,k mint kellene!!!
                sb.Append("\clvertalt\clcbpat" & _IrowbandBGColor & "\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & i)
            Next


            'Fejléc sor léterhozása vége



            _Rowcountwrite += 1
            'Áttérhetek a sorokra  loop 
            'Sorok feltöltése
            For LoopWrite As Short = 0 To _rowcount - 2
                'Csoportosító sor ellenőrzése és beszúása  '
                If _Grid.IsGroupRow(_Grid.Columns.View.GetVisibleRowHandle(LoopWrite)) Then
                    sb.Append("\row")
                    sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetGroupRowDisplayText(_Grid.Columns.View.GetVisibleRowHandle(LoopWrite)).ToString) & "}\cell")
                    sb.Append("\trowd\irow" & _Rowcountwrite & "\irowband" & _Rowcountwrite & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trftsWidth1\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108\tblindtype3\tblind0")
                    sb.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth9619\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & _Borderaligncol)
                    _Rowcountwrite += 1

                Else
                    'normál sor
                    sb.Append("\row")
                    'Ciklus az aktuális adatsou oszlopain
                    For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                        'ha nem double akkor a simen formázott tartalom  
                        If _Grid.Columns.View.VisibleColumns.Item(i).ColumnType.FullName <> "System.Double" And _Grid.Columns.View.VisibleColumns.Item(i).ColumnType.FullName <> "System.Boolean" Then
                            'A DocTypeVariantName
                            sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetRowCellDisplayText(_Grid.Columns.View.GetVisibleRowHandle(LoopWrite), _Grid.Columns.View.VisibleColumns.Item(i))) & "}\cell")
                        Else
                            ' Boolean cells are written as the fixed texts "Van" or "Nincs"
                            ' rather than the grid's display text.
                            If _Grid.Columns.View.VisibleColumns.Item(i).ColumnType.FullName = "System.Boolean" Then
                                If _Grid.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(LoopWrite), _Grid.Columns.View.VisibleColumns.Item(i)) = True Then
                                    sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0 Van}\cell")
                                Else
                                    sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0 Nincs}\cell")
                                End If

                            Else
                                ' Double values are right-aligned and formatted with two
                                ' decimals and thousands grouping using the current culture,
                                ' e.g. 1234.5 becomes "1,234.50" under an English culture.
                                sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0\qr " & LTrim(RTrim(Format(_Grid.Columns.View.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(LoopWrite), _Grid.Columns.View.VisibleColumns.Item(i)), "#,##0.00"))) & "}\qr\cell")
                            End If
                        End If
                    Next
                    'Sor lezárása
                    sb.Append("\trowd\irow" & _Rowcountwrite & "\irowband" & _Rowcountwrite & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
                    For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                        sb.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & i)
                    Next
                    _Rowcountwrite += 1
                End If

            Next

            'Utolsó sor: csoport sor vagy normál sor
            If _Grid.IsGroupRow(_Grid.Columns.View.GetVisibleRowHandle(_rowcount - 1)) Then
                sb.Append("\row")
                sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.GetGroupRowDisplayText(_Grid.Columns.View.GetVisibleRowHandle(_rowcount - 1)).ToString) & "}\cell")
                sb.Append("\trowd\irow" & _Rowcountwrite & "\irowband" & _Rowcountwrite & "\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trftsWidth1\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108\tblindtype3\tblind0")
                sb.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth9619\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & _Borderaligncol)
                'Utolsó sor lezárása
            Else
                sb.Append("\row")
                For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                    'ha nem double akkor a simen formázott tartalom  
                    If _Grid.Columns.View.VisibleColumns.Item(i).ColumnType.FullName <> "System.Double" And _Grid.Columns.View.VisibleColumns.Item(i).ColumnType.FullName <> "System.Boolean" Then
                        'Sor függő rész
                        sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0 " & GeneralFunction.EscapeRtfText(_Grid.Columns.View.GetRowCellDisplayText(_Grid.Columns.View.GetVisibleRowHandle(_rowcount - 1), _Grid.Columns.View.VisibleColumns.Item(i))) & "}\cell")
                    Else
                        If _Grid.Columns.View.VisibleColumns.Item(i).ColumnType.FullName = "System.Boolean" Then
                            If _Grid.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(_rowcount - 1), _Grid.Columns.View.VisibleColumns.Item(i)) = True Then
                                sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0 Van}\cell")
                            Else
                                sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0 Nincs}\cell")
                            End If
                        Else
                            sb.Append("\pard\plain\ql\intbl{\fs" & _LF & "\cf0\qr " & LTrim(RTrim(Format(_Grid.Columns.View.GetRowCellValue(_Grid.Columns.View.GetVisibleRowHandle(_rowcount - 1), _Grid.Columns.View.VisibleColumns.Item(i)), "#,##0.00"))) & "}\qr\cell")
                        End If
                    End If
                Next
                sb.Append("\trowd\irow" & _Rowcountwrite & "\irowband" & _Rowcountwrite & "\lastrow\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trleft-108\trautofit1\trpaddfl3\trpaddl108\trpaddfr3\trpaddr108")
                For i As Integer = 0 To _Grid.Columns.View.VisibleColumns.Count - 1
                    sb.Append("\clvertalt\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cltxlrtb\clftsWidth3\clwWidth3302\clpadfr3\clpadr108\clpadft3\clpadt108\cellx" & i)
                Next
                'Utolsó sor lezárása

            End If
            sb.Append("\row\pard\plain\ql")

            'Insert STRING replacement in to a DocumentBody
            _Return = _DocumentBody.Replace(_Tag, sb.ToString)
            ' Only a font table whose font 0 is exactly "Times New Roman" is renamed to
            ' _FontType. Any other font table is left as it is.
            If _Return.Contains("\fonttbl{\f0 Times New Roman;") Then
                _Return = _Return.Replace("\fonttbl{\f0 Times New Roman;", "\fonttbl{\f0 " & _FontType & ";")
            End If
        Else
            'Ha nincs beszúrt sor akkor kiszedem a taget, ha már beraktuk egy listsázli a gridet a kurzorazott helyre, de aztán üresen inditjuk a listát 
            _Return = _DocumentBody.Replace(_Tag, " ")
        End If

        Return _Return
    End Function
    ''' <summary>
    ''' Egy RGB listából lekérdezi hogy az RTF Color table tartalmazza-e már a megragadott színt. Értéknélküli színek (pl : Fehér 255,255,255) nem módosít.
    ''' </summary>
    ''' <param name="_RGB">Szín</param>
    Public Function ColorTablereplacement(ByVal _DocumentBody As String, ByVal _RGB As String) As String()
        ' Element 0 is the color index as text, element 1 is the possibly extended body. The
        ' caller reads them in that order.
        Dim _Return(1) As String
        'Formatting RGB Colors
        Dim _Temp() As String
        _Temp = _RGB.Split(",")
        Dim _ColorRowNumber As Integer = -1
        'Lekérdezem a DocumentBodyban található jelenleg beállított Color tablet 
        Dim _ColorTablesource As String = _DocumentBody.Remove(0, InStr(_DocumentBody, "{\colortbl", CompareMethod.Binary) + "{\colortbl".Length - 1)
        _ColorTablesource = _ColorTablesource.Remove(InStr(_ColorTablesource, "}", CompareMethod.Binary) - 1)
        'Visszaadja a jelenleg megtalált legutolsó sorszámot a colortblben
        Dim _ColortblArray() As String = _ColorTablesource.Split(";")
        For I As Integer = 0 To _ColortblArray.Length - 1
            'Szétszedem a meglévő colortable -t ; elválasztás szerint 
            If _ColortblArray(I) = "\red" & _Temp(0) & "\green" & _Temp(1) & "\blue" & _Temp(2) & " " Then
                'Eltárolom a sor ID-jét 
                _ColorRowNumber = I
            End If
        Next
        'Ha most adtam hozzá, akkor hozzáadom a colortabl-t 
        If _ColorRowNumber = -1 Then
            Dim sbc As System.Text.StringBuilder = New System.Text.StringBuilder
            sbc.Append("{\colortbl")
            For I As Integer = 0 To _ColortblArray.Length - 2
                'Torolom az utolsó || ot -2
                sbc.Append(_ColortblArray(I) & ";")
            Next
            sbc.Append("\red" & _Temp(0) & "\green" & _Temp(1) & "\blue" & _Temp(2) & " ;}")
            Dim InsertString As String = "{\colortbl" & _ColorTablesource & "}"
            _DocumentBody = _DocumentBody.Replace(InsertString, sbc.ToString)
            ' The new entry sits after the existing entries, so its index is Length - 1. With
            ' three existing entries the split gives four elements, and the new color gets
            ' index 3.
            _Return(0) = _ColortblArray.Length - 1
            _Return(1) = _DocumentBody
        Else
            _Return(0) = _ColorRowNumber
            _Return(1) = _DocumentBody
        End If
        Return _Return
    End Function

    Private Sub aRestoreDocumentTemplate_OfferOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRestoreDocumentTemplate_OfferOut.Execute
        Dim _XpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _OfferOutHeader As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
        ' Overwrites the current body with the template from the offer parameters. Edits to
        ' the body are lost, and nothing is committed here.
        _OfferOutHeader.DocumentBody = _OfferOutHeader.OfferOutParameters.DocumentBody
    End Sub

    Private Sub aGeneratePDFandSendDefaultMailClient_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGeneratePDFandSendDefaultMailClient.Execute
        CreatePDFAndSendToDefaultMailClient()
    End Sub

End Class
